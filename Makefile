# NetDoc AD on this machine: `make` builds the add-in, the stand-ins and the native stand-ins into
# bin/; `make test` builds and runs the tests; `make start` starts the program. The tests and the
# program need the domain controller of stubs/ad running (bash stubs/ad/start-dc.sh).
export USERDOMAIN ?= EXAMPLE
export LOGONSERVER ?= \\localhost
export MONO_IOMAP = all
PACKAGES = $(shell dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
XUNIT = $(PACKAGES)xunit.runner.console/2.9.3/tools/net472/xunit.console.exe

.PHONY: all test start
all:
	dotnet build stubs/VisioHost/VisioHost.vbproj
	dotnet build tests/NetDocAD.Tests.vbproj
	gcc -shared -fPIC -Wall -o bin/libnetapi32.so stubs/native/netapi32.c
	gcc -shared -fPIC -Wall -o bin/libuser32.so stubs/native/user32.c

test: all
	xvfb-run -a mono $(XUNIT) bin/NetDocAD.Tests.dll -noshadow -parallel none

start: all
	cd bin && mono VisioHost.exe
