BIN = src/bin/Debug/net48
STUB = stubs/morphprg/libmorphprg.so
MODULES = MorphIC=FT000001;MorphIC=FT000002;Loader=FT000003

RUNNER = $(shell dotnet nuget locals global-packages -l | sed 's/^[^/]*//')xunit.runner.console/2.9.3/tools/net452/xunit.console.exe

build:
	gcc -Wall -shared -fPIC -o $(STUB) stubs/morphprg/morphprg.c
	dotnet build tests

test: build
	LD_LIBRARY_PATH=$(CURDIR)/stubs/morphprg mono $(RUNNER) tests/bin/Debug/net48/Tests.dll -noshadow

run: build
	MORPHPRG_MODULES='$(MODULES)' LD_LIBRARY_PATH=$(CURDIR)/stubs/morphprg mono $(BIN)/MorphLdVBNETApp.exe

.PHONY: build test run
