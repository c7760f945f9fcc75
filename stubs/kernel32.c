/* Stand-in for Windows' kernel32.dll under Mono on Linux: only GetLogicalDrives, which
 * AutoCompleteTextBox calls. Mono's own config maps kernel32.dll, so NetResize.dll.config
 * maps this function to libkernel32.so. This host has no drive letters. */
int GetLogicalDrives(void) { return 0; }
