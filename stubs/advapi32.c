/* Stand-in for the three advapi32 registry functions that Module1 calls, for Mono on Linux
 * (loaded as libadvapi32.so), over a registry kept as folders. The folder that the environment
 * variable REGISTRY_ROOT names holds HKEY_LOCAL_MACHINE; a key is a folder below it
 * (HKEY_LOCAL_MACHINE\SOFTWARE\... is HKEY_LOCAL_MACHINE/SOFTWARE/...), and a value is a file in
 * its key's folder that holds the string (REG_SZ). */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

#define HKEY_LOCAL_MACHINE 0x80000002u
#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_MORE_DATA 234
#define REG_SZ 1
#define MAX_KEYS 64

static char *open_keys[MAX_KEYS]; /* the folder of handle i + 1 */

static const char *key_folder(int handle)
{
	if (handle > 0 && handle <= MAX_KEYS)
		return open_keys[handle - 1];
	return NULL;
}

/* base/name with each backslash of name made a slash; the caller frees it */
static char *join(const char *base, const char *name)
{
	char *path = malloc(strlen(base) + strlen(name) + 2), *c;

	sprintf(path, "%s/%s", base, name);
	for (c = path + strlen(base); *c != '\0'; c++)
		if (*c == '\\')
			*c = '/';
	return path;
}

int RegOpenKeyExA(int key, const char *sub_key, int options, int sam_desired, int *result)
{
	char *base, *folder;
	const char *root = getenv("REGISTRY_ROOT");
	struct stat st;
	int i;

	if ((unsigned)key != HKEY_LOCAL_MACHINE || root == NULL)
		return ERROR_INVALID_HANDLE;
	base = join(root, "HKEY_LOCAL_MACHINE");
	folder = join(base, sub_key);
	free(base);
	if (stat(folder, &st) != 0 || !S_ISDIR(st.st_mode)) {
		free(folder);
		return ERROR_FILE_NOT_FOUND;
	}
	for (i = 0; i < MAX_KEYS && open_keys[i] != NULL; i++)
		;
	if (i == MAX_KEYS) {
		free(folder);
		return ERROR_FILE_NOT_FOUND;
	}
	open_keys[i] = folder;
	*result = i + 1;
	return ERROR_SUCCESS;
}

/* data is a buffer of *size bytes, or null to ask the size: Module1 passes an Integer 0 for it,
 * so only its low 32 bits are looked at for that */
int RegQueryValueExA(int key, const char *value_name, int reserved, int *type, char *data,
		int *size)
{
	const char *folder = key_folder(key);
	char *path;
	FILE *file;
	long length;

	if (folder == NULL)
		return ERROR_INVALID_HANDLE;
	path = join(folder, value_name);
	file = fopen(path, "rb");
	free(path);
	if (file == NULL)
		return ERROR_FILE_NOT_FOUND;
	fseek(file, 0, SEEK_END);
	length = ftell(file);
	rewind(file);
	if (type != NULL)
		*type = REG_SZ;
	if ((uint32_t)(uintptr_t)data != 0) {
		if (*size < length + 1) {
			*size = length + 1;
			fclose(file);
			return ERROR_MORE_DATA;
		}
		data[fread(data, 1, length, file)] = '\0';
	}
	fclose(file);
	*size = length + 1;
	return ERROR_SUCCESS;
}

int RegCloseKey(int key)
{
	if (key_folder(key) == NULL)
		return ERROR_INVALID_HANDLE;
	free(open_keys[key - 1]);
	open_keys[key - 1] = NULL;
	return ERROR_SUCCESS;
}
