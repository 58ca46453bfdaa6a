# Builds the user32 stand-in, the program and its tests, and runs the tests under Xvfb.
RUNNER = $(HOME)/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe

test: stubs/user32/libuser32.so
	dotnet build tests
	LD_LIBRARY_PATH=$(CURDIR)/stubs/user32 xvfb-run -a mono $(RUNNER) tests/bin/Debug/net48/ssCPUPower.Tests.dll

stubs/user32/libuser32.so: stubs/user32/user32.c
	gcc -shared -fPIC -O2 -o $@ $< -lX11 -lXi -lpthread
