# Builds ClockLock, AutoLogOff, their libraries, LSAPolicies' example and the native Windows API
# stand-in into build/, and runs the tests from tests/bin. See README.md.
BUILD := $(CURDIR)/build
TESTBIN := $(CURDIR)/tests/bin
RUNNER := $(or $(NUGET_PACKAGES),$(HOME)/.nuget/packages)/xunit.runner.console/2.9.3/tools/net48
NATIVE := advapi32 netapi32 user32 kernel32

.PHONY: all test run service example

all: $(NATIVE:%=$(BUILD)/lib%.so)
	dotnet build -nologo -v q AutoLogOff/src/AutoLogOff.vbproj
	dotnet build -nologo -v q examples/LsaPolicies/LsaPoliciesExample.vbproj

$(BUILD)/lib%.so: stubs/winapi.c
	mkdir -p $(BUILD)
	gcc -shared -fPIC -O2 -Wall -o $@ $<

test: all
	dotnet build -nologo -v q tests/Tests.vbproj
	cp $(RUNNER)/xunit.console.exe* $(RUNNER)/*.dll $(BUILD)/lib*.so $(TESTBIN)/
	rm -rf $(TESTBIN)/registry
	cd $(TESTBIN) && LD_LIBRARY_PATH=$(TESTBIN) MONO_REGISTRY_PATH=$(TESTBIN)/registry \
		WINAPI_RIGHTS_FILE=$(TESTBIN)/lsa-rights.txt WINAPI_REQUEST_LOG=$(TESTBIN)/winapi-requests.log \
		timeout 900 xvfb-run -a mono xunit.console.exe Tests.dll -noshadow -parallel none -appdomains denied

# ClockLock as an administrator (root), on this display or under Xvfb where there is none.
# The first start passes /install, as setup does: make run ARGS=/install
run: all
	cd $(BUILD) && LD_LIBRARY_PATH=$(BUILD) SCM_SERVICES=$(BUILD)/AutoLogOff.exe \
		$(if $(DISPLAY),,xvfb-run -a) mono ClockLock.exe $(ARGS)

# The AutoLogOff service under mono-service, with the lock file that ClockLock's stand-in reads.
service: all
	cd $(BUILD) && LD_LIBRARY_PATH=$(BUILD) mono-service -l:$(BUILD)/AutoLogOff.exe.lock -d:$(BUILD) $(BUILD)/AutoLogOff.exe

# The LSAPolicies library's example, as root: make example ARGS="SeSystemtimePrivilege daemon bin"
example: all
	cd $(BUILD) && LD_LIBRARY_PATH=$(BUILD) mono LsaPoliciesExample.exe $(ARGS)
