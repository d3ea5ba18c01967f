/* Stand-in for the four kernel32 functions that Module1.ExecCmd calls, for Mono on Linux
 * (loaded as libkernel32.so). CreateProcessA starts the command line as a child process: its
 * first word is the program, looked up on PATH, and the rest of the line is the child's one
 * argument, the raw command line Windows would hand it. A handle is the child's process id. */
#include <spawn.h>
#include <stdlib.h>
#include <string.h>
#include <sys/wait.h>

extern char **environ;

#define MAX_CHILDREN 64
/* hProcess and hThread are both the process id: each open handle counts in open_handles. */
static struct { int pid, exit_code, done, open_handles; } children[MAX_CHILDREN];

static int find_child(int handle)
{
	for (int i = 0; i < MAX_CHILDREN; i++)
		if (children[i].pid == handle && handle != 0)
			return i;
	return -1;
}

int CreateProcessA(const char *application, char *command_line, int process_attributes,
		int thread_attributes, int inherit_handles, int creation_flags, int environment,
		const char *current_directory, void *startup_info, int *process_information)
{
	int slot, pid;
	char *line = strdup(command_line), *rest, *argv[3];

	for (slot = 0; slot < MAX_CHILDREN && children[slot].pid != 0; slot++)
		;
	if (slot == MAX_CHILDREN || line == NULL) {
		free(line);
		return 0;
	}
	rest = line + strcspn(line, " ");
	if (*rest != '\0')
		*rest++ = '\0';
	argv[0] = line;
	argv[1] = *rest != '\0' ? rest : NULL;
	argv[2] = NULL;
	if (posix_spawnp(&pid, line, NULL, NULL, argv, environ) != 0) {
		free(line);
		return 0;
	}
	free(line);
	children[slot].pid = pid;
	children[slot].done = 0;
	children[slot].open_handles = 2;
	process_information[0] = pid; /* hProcess */
	process_information[1] = pid; /* hThread */
	process_information[2] = pid; /* dwProcessID */
	process_information[3] = pid; /* dwThreadID */
	return 1;
}

int WaitForSingleObject(int handle, int milliseconds)
{
	int i = find_child(handle), status;

	if (i < 0)
		return -1; /* WAIT_FAILED */
	if (!children[i].done) {
		if (waitpid(children[i].pid, &status, 0) != children[i].pid)
			return -1;
		children[i].exit_code = WIFEXITED(status) ? WEXITSTATUS(status) : 1;
		children[i].done = 1;
	}
	return 0; /* WAIT_OBJECT_0 */
}

int GetExitCodeProcess(int handle, int *exit_code)
{
	int i = find_child(handle);

	if (i < 0)
		return 0;
	*exit_code = children[i].done ? children[i].exit_code : 259; /* STILL_ACTIVE */
	return 1;
}

int CloseHandle(int handle)
{
	int i = find_child(handle);

	if (i < 0)
		return 0;
	if (--children[i].open_handles == 0)
		children[i].pid = 0;
	return 1;
}
