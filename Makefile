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
all: $(LIB) $(BUILD)/mono.config
	dotnet build $(ROOT)/tests/FormSysMenuValueAdd.Tests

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

test: all
	mkdir -p $(BUILD)/home/Desktop
	@# Without a display, start one with a window manager (Form.Activated needs one).
	if [ -z "$$DISPLAY" ]; then export DISPLAY=:99; (Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 &); \
	    sleep 2; (openbox >/dev/null 2>&1 &); sleep 1; fi; \
	$(TEST_ENV) dotnet test $(ROOT)/tests/FormSysMenuValueAdd.Tests --no-build

run-001: all
	$(RUN_ENV) mono 001_FormSysMenuValueAdd/src/bin/Debug/net48/FormSysMenuValueAdd.exe

clean:
	rm -rf $(BUILD)
