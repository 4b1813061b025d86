# Builds the stand-in and the projects, starts the demo, runs the tests (see README.md).
export LD_LIBRARY_PATH := $(CURDIR)/stubs/lib
.PHONY: stub run test

stub:
	$(MAKE) -s -C stubs

run: stub
	dotnet run --project src/Program.csproj

test: stub
	dotnet test tests/CardTests && dotnet test tests/VbTests
