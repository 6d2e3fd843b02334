# Builds both parts with their stand-ins and runs all tests (see README.md).
BUILD := $(CURDIR)/build
NATIVE := $(BUILD)/native
CFLAGS := -O2 -Wall -Wextra -shared -fPIC -fvisibility=hidden
RUNNER = $(firstword $(wildcard $(HOME)/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe))
export BT_STANDIN_DIR := $(BUILD)/standin
export MONO_IOMAP := all

.PHONY: all native test example

all: native
	dotnet build BTKV.slnx

native: $(NATIVE)/libbtCommLib.dll.so $(NATIVE)/libbtUnifyLib.dll.so

$(NATIVE)/libbtCommLib.dll.so: stubs/native/btcommlib.c stubs/native/btcommon.c stubs/native/btstub.h
	mkdir -p $(NATIVE) $(BT_STANDIN_DIR)
	gcc $(CFLAGS) -o $@ stubs/native/btcommlib.c stubs/native/btcommon.c

$(NATIVE)/libbtUnifyLib.dll.so: stubs/native/btunifylib.c stubs/native/btcommon.c stubs/native/btstub.h
	mkdir -p $(NATIVE) $(BT_STANDIN_DIR)
	gcc $(CFLAGS) -o $@ stubs/native/btunifylib.c stubs/native/btcommon.c -lsqlite3 -lz

test: all
	dotnet test 001_SyrivoCommLib/tests --no-build
	cd 002_BTKVwedgeE/tests/bin/Debug/net48 && xvfb-run -a -s "-screen 0 480x640x24" mono $(RUNNER) BTKVwedgeE.Tests.dll -parallel none < /dev/null

example: all
	dotnet run --project 001_SyrivoCommLib/example --no-build
