# One build for everything: the win32 stand-in, its Mono config, both programs, the stand-ins
# and the tests. `make test` builds it all and runs every test.
ROOT := $(CURDIR)
BUILD := build
LIB := $(BUILD)/libwin32.so
# The environment that both programs and the tests run in; the tests get a HOME of their own,
# whose Desktop receives the screenshots.
RUN_ENV := MONO_CONFIG=$(ROOT)/$(BUILD)/mono.config MONO_IOMAP=all PATH=$(ROOT)/stubs/bin:$$PATH

TEST_ENV := HOME=$(ROOT)/$(BUILD)/home $(RUN_ENV)

.PHONY: all test run-001 run-002 clean
TESTS := tests/FormSysMenuValueAdd.Tests tests/ReportGenie.Tests

all: $(LIB) $(BUILD)/mono.config
	for t in $(TESTS); do dotnet build $$t || exit 1; done

$(LIB): stubs/win32/win32.c
	mkdir -p $(BUILD)
	gcc -shared -fPIC -O2 -Wall -o $@ $< -lX11 -ldl

# A copy of Mono's own config that sends user32 and gdi32 to the stand-in, and libgdiplus'
# GdipCreateBitmapFromHBITMAP too, so that Bitmap.FromHbitmap takes the stand-in's bitmaps.
$(BUILD)/mono.config: /etc/mono/config
	mkdir -p $(BUILD)
	sed -e '/dll="gdi32"/d' \
	    -e 's|<dllmap dll="gdiplus" target|<dllmap dll="gdiplus"><dllentry dll="$(ROOT)/$(LIB)" name="GdipCreateBitmapFromHBITMAP" target="GdipCreateBitmapFromHBITMAP"/></dllmap>\n\t<dllmap dll="gdiplus" target|' \
	    -e 's|</configuration>|<dllmap dll="user32" target="$(ROOT)/$(LIB)"/><dllmap dll="user32.dll" target="$(ROOT)/$(LIB)"/><dllmap dll="gdi32" target="$(ROOT)/$(LIB)"/><dllmap dll="GDI32" target="$(ROOT)/$(LIB)"/>\n</configuration>|' $< > $@
	grep -q GdipCreateBitmapFromHBITMAP $@

# In-process tests run on DISPLAY, which has no window manager (there Form.Activated does not
# fire); the command-line tests start the program on WM_DISPLAY, which has one. Each that is
# not set is started here.
test: all
	mkdir -p $(BUILD)/home/Desktop
	if [ -z "$$DISPLAY" ]; then export DISPLAY=:99; (Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 &); sleep 2; fi; \
	if [ -z "$$WM_DISPLAY" ]; then export WM_DISPLAY=:98; (Xvfb :98 -screen 0 1280x1024x24 >/dev/null 2>&1 &); \
	    sleep 2; (DISPLAY=:98 openbox >/dev/null 2>&1 &); sleep 1; fi; \
	status=0; for t in $(TESTS); do $(TEST_ENV) dotnet test $$t --no-build || status=1; done; exit $$status

run-001: all
	$(RUN_ENV) mono 001_FormSysMenuValueAdd/src/bin/Debug/net48/FormSysMenuValueAdd.exe

# ARGS="<report name>" runs that report from the command line.
run-002: all
	$(RUN_ENV) mono 002_ReportGenie/src/bin/Debug/net48/ReportGenie.exe $(ARGS)

clean:
	rm -rf $(BUILD)
