/*
 * Stands in for the Windows DLLs user32, kernel32, shell32 and mpr, which cannot be had here.
 * Built by the Makefile beside this file into libuser32.so, libkernel32.so, libshell32.so and
 * libmpr.so, which Mono finds beside the assemblies that declare them. Only the entry points
 * the parts declare and call are here, each doing its work on this machine. Mono passes the
 * strings of CharSet.Auto and plain declarations as UTF-8, so paths arrive as char*; a Windows
 * path's "\" is read as "/". This machine has one root, given in the navigator's three-character
 * drive form "/.\" (with MONO_IOMAP=all, "/.\tmp\" reaches /tmp).
 */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <ctype.h>
#include <unistd.h>
#include <sys/stat.h>
#include <dlfcn.h>
#include <sys/syscall.h>

#define ROOT "/.\\"
#define DRIVE_NO_ROOT_DIR 1
#define DRIVE_FIXED 3
#define FILE_ATTRIBUTE_READONLY 0x1
#define FILE_ATTRIBUTE_HIDDEN 0x2
#define FILE_ATTRIBUTE_DIRECTORY 0x10
#define FILE_ATTRIBUTE_NORMAL 0x80
#define SHGFI_TYPENAME 0x400
#define SHGFI_SYSICONINDEX 0x4000
#define SHGFI_USEFILEATTRIBUTES 0x10
#define SE_ERR_NOASSOC 31
#define ERROR_CANCELLED 1223

/* A Windows path as a path of this machine: "\" becomes "/". */
static char *unix_path(const char *path, const char *name)
{
	size_t n = strlen(path), m = name ? strlen(name) : 0;
	char *p = malloc(n + m + 2), *c;
	strcpy(p, path);
	if (name) {
		if (n && p[n - 1] != '\\' && p[n - 1] != '/')
			strcat(p, "/");
		strcat(p, name);
	}
	for (c = p; *c; c++)
		if (*c == '\\')
			*c = '/';
	return p;
}

/* The last part of a path, trailing separators ignored. */
static void base_name(const char *path, char *out, size_t size)
{
	size_t end = strlen(path), start;
	while (end > 1 && (path[end - 1] == '/' || path[end - 1] == '\\'))
		end--;
	start = end;
	while (start > 0 && path[start - 1] != '/' && path[start - 1] != '\\')
		start--;
	if (end - start >= size)
		end = start + size - 1;
	memcpy(out, path + start, end - start);
	out[end - start] = 0;
}

/* ---- kernel32 ---- */

/* The roots, each followed by a NUL, and a final NUL; returns the length without the last NUL. */
int GetLogicalDriveStringsW(int nBufferLength, char *lpBuffer)
{
	int needed = (int)strlen(ROOT) + 1;
	if (nBufferLength <= needed)
		return needed + 1;
	memcpy(lpBuffer, ROOT, needed);
	lpBuffer[needed] = 0;
	return needed;
}

int GetDriveTypeW(const char *root)
{
	return strcmp(root, ROOT) == 0 ? DRIVE_FIXED : DRIVE_NO_ROOT_DIR;
}

int GetFileAttributes(const char *fileName)
{
	char *p = unix_path(fileName, NULL), name[256];
	struct stat st;
	int attributes = 0;
	if (stat(p, &st) != 0) {
		free(p);
		return -1;
	}
	if (S_ISDIR(st.st_mode))
		attributes |= FILE_ATTRIBUTE_DIRECTORY;
	if (access(p, W_OK) != 0)
		attributes |= FILE_ATTRIBUTE_READONLY;
	base_name(p, name, sizeof name);
	if (name[0] == '.' && strcmp(name, ".") != 0 && strcmp(name, "..") != 0)
		attributes |= FILE_ATTRIBUTE_HIDDEN;
	free(p);
	return attributes ? attributes : FILE_ATTRIBUTE_NORMAL;
}

int GetCurrentThreadId(void)
{
	return (int)syscall(SYS_gettid);
}

/* ---- shell32 ---- */

/* SHFILEINFO as Mono lays it out with CharSet.Auto here (one byte a character). */
typedef struct {
	void *hIcon;
	int32_t iIcon;
	int32_t dwAttributes;
	char szDisplayName[260];
	char szTypeName[80];
} SHFILEINFO;

/* Fills the display and type names; icon index 0, as there is no system image list. */
intptr_t SHGetFileInfo(const char *path, int fileAttributes, SHFILEINFO *psfi, int cbFileInfo, int flags)
{
	char *p = unix_path(path ? path : "", NULL), name[256];
	struct stat st;
	int directory;
	if (cbFileInfo < (int)sizeof(SHFILEINFO)) {
		free(p);
		return 0;
	}
	memset(psfi, 0, sizeof(SHFILEINFO));
	base_name(p, name, sizeof name);
	strncpy(psfi->szDisplayName, name, sizeof psfi->szDisplayName - 1);
	if (flags & SHGFI_USEFILEATTRIBUTES)
		directory = (fileAttributes & FILE_ATTRIBUTE_DIRECTORY) != 0;
	else
		directory = stat(p, &st) == 0 && S_ISDIR(st.st_mode);
	free(p);
	if (flags & SHGFI_TYPENAME) {
		const char *dot = strrchr(name, '.');
		if (directory)
			strcpy(psfi->szTypeName, "File Folder");
		else if (dot && dot != name && dot[1] && strlen(dot + 1) < 60) {
			char *t = psfi->szTypeName;
			for (dot++; *dot; dot++)
				*t++ = (char)toupper((unsigned char)*dot);
			strcpy(t, " File");
		} else
			strcpy(psfi->szTypeName, "File");
	}
	return (flags & SHGFI_SYSICONINDEX) ? 0 : 1;
}

/* IMalloc: a COM object whose Alloc and Free are malloc and free. */
typedef struct Malloc Malloc;
typedef struct {
	int (*QueryInterface)(Malloc *, const void *, void **);
	unsigned (*AddRef)(Malloc *);
	unsigned (*Release)(Malloc *);
	void *(*Alloc)(Malloc *, int32_t);
	void *(*Realloc)(Malloc *, void *, int32_t);
	void (*Free)(Malloc *, void *);
	int32_t (*GetSize)(Malloc *, void *);
	int32_t (*DidAlloc)(Malloc *, void *);
	void (*HeapMinimize)(Malloc *);
} MallocVtbl;
struct Malloc {
	const MallocVtbl *vtbl;
};

static int malloc_query(Malloc *self, const void *iid, void **out) { (void)iid; *out = self; return 0; }
static unsigned malloc_addref(Malloc *self) { (void)self; return 1; }
static unsigned malloc_release(Malloc *self) { (void)self; return 1; }
static void *malloc_alloc(Malloc *self, int32_t cb) { (void)self; return malloc(cb); }
static void *malloc_realloc(Malloc *self, void *pv, int32_t cb) { (void)self; return realloc(pv, cb); }
static void malloc_free(Malloc *self, void *pv) { (void)self; free(pv); }
static int32_t malloc_getsize(Malloc *self, void *pv) { (void)self; (void)pv; return -1; }
static int32_t malloc_didalloc(Malloc *self, void *pv) { (void)self; (void)pv; return -1; }
static void malloc_heapminimize(Malloc *self) { (void)self; }

static const MallocVtbl malloc_vtbl = {
	malloc_query, malloc_addref, malloc_release, malloc_alloc, malloc_realloc,
	malloc_free, malloc_getsize, malloc_didalloc, malloc_heapminimize
};
static Malloc shell_malloc = { &malloc_vtbl };

int32_t SHGetMalloc(Malloc **ppMalloc)
{
	*ppMalloc = &shell_malloc;
	return 0;
}

/* An empty item-id list (the folder itself), allocated with the allocator above. */
int32_t SHGetSpecialFolderLocation(void *hwndOwner, int32_t nFolder, void **ppidl)
{
	(void)hwndOwner;
	(void)nFolder;
	*ppidl = calloc(1, 2);
	return *ppidl ? 0 : -1;
}

/* Opens the file with xdg-open where present; returns above 32 when started. */
int ShellExecute(int hwnd, const char *operation, const char *file, const char *parameters, const char *directory, int showCmd)
{
	char *p = unix_path(directory ? directory : "", file);
	pid_t pid;
	(void)hwnd; (void)operation; (void)parameters; (void)showCmd;
	if (access("/usr/bin/xdg-open", X_OK) != 0) {
		free(p);
		return SE_ERR_NOASSOC;
	}
	pid = fork();
	if (pid == 0) {
		if (fork() == 0)
			execl("/usr/bin/xdg-open", "xdg-open", p, (char *)NULL);
		_exit(0);
	}
	free(p);
	return pid > 0 ? 42 : SE_ERR_NOASSOC;
}

/* ---- user32 ---- */

/* No system image list to attach. */
intptr_t SendMessage(void *hWnd, int wMsg, int wParam, int lParam)
{
	(void)hWnd; (void)wMsg; (void)wParam; (void)lParam;
	return 0;
}

int DestroyIcon(int hIcon)
{
	(void)hIcon;
	return 1;
}

void *GetActiveWindow(void)
{
	return NULL;
}

#define VK_CAPITAL 0x14
#define VK_NUMLOCK 0x90
#define VK_SCROLL 0x91

/* The toggle state (low bit) of Caps, Num and Scroll Lock, read from the X server's keyboard
 * indicators (libX11 loaded at run time); 0 for other keys or without a display. */
short GetKeyState(int keyCode)
{
	static void *x11, *display;
	static void *(*open_display)(const char *);
	static unsigned long (*intern_atom)(void *, const char *, int);
	static int (*named_indicator)(void *, unsigned long, int *, int *, void *, void *);
	const char *name;
	int on = 0;
	switch (keyCode) {
	case VK_CAPITAL: name = "Caps Lock"; break;
	case VK_NUMLOCK: name = "Num Lock"; break;
	case VK_SCROLL: name = "Scroll Lock"; break;
	default: return 0;
	}
	if (!x11) {
		x11 = dlopen("libX11.so.6", RTLD_LAZY);
		if (!x11)
			return 0;
		open_display = (void *(*)(const char *))dlsym(x11, "XOpenDisplay");
		intern_atom = (unsigned long (*)(void *, const char *, int))dlsym(x11, "XInternAtom");
		named_indicator = (int (*)(void *, unsigned long, int *, int *, void *, void *))dlsym(x11, "XkbGetNamedIndicator");
	}
	if (!display && open_display)
		display = open_display(NULL);
	if (!display || !intern_atom || !named_indicator)
		return 0;
	if (!named_indicator(display, intern_atom(display, name, 0), NULL, &on, NULL, NULL))
		return 0;
	return on ? 1 : 0;
}

/* X11 has no Windows hook chain: a handle that is never called. */
int SetWindowsHookEx(int idHook, void *lpfn, int hmod, int dwThreadId)
{
	static int next_hook;
	(void)idHook; (void)lpfn; (void)hmod; (void)dwThreadId;
	return ++next_hook;
}

int UnhookWindowsHookEx(int hhk)
{
	(void)hhk;
	return 1;
}

int CallNextHookEx(int hhk, int nCode, int wParam, int lParam)
{
	(void)hhk; (void)nCode; (void)wParam; (void)lParam;
	return 0;
}

/* No window menu here: a handle, and success for its changes. */
int GetSystemMenu(int hWnd, int bRevert)
{
	(void)bRevert;
	return hWnd ? hWnd : 1;
}

int AppendMenu(int hMenu, int wFlags, int wIDNewItem, const char *lpNewItem)
{
	(void)hMenu; (void)wFlags; (void)wIDNewItem; (void)lpNewItem;
	return 1;
}

int ModifyMenu(int hMenu, int uPosition, int uFlags, int uIDNewItem, const char *lpNewItem)
{
	(void)hMenu; (void)uPosition; (void)uFlags; (void)uIDNewItem; (void)lpNewItem;
	return 1;
}

int DeleteMenu(int hMenu, int uPosition, int uFlags)
{
	(void)hMenu; (void)uPosition; (void)uFlags;
	return 1;
}

/* ---- mpr: no network-drive dialogs here ---- */

int WNetConnectionDialog(int hwnd, int dwType)
{
	(void)hwnd; (void)dwType;
	return ERROR_CANCELLED;
}

int WNetDisconnectDialog(int hwnd, int dwType)
{
	(void)hwnd; (void)dwType;
	return ERROR_CANCELLED;
}
