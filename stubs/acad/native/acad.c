/* Stand-in for the host's native entry points: each forwards to a handler that the command line
   (acad.exe) hands over at start, so that the work is done in VB. */
typedef int (*get_sym_fn)(const void *name, void **result);
typedef int (*put_sym_fn)(const void *name, void *value);
typedef int (*invoke_fn)(void *args, void **result);

static get_sym_fn get_sym;
static put_sym_fn put_sym;
static invoke_fn invoke;

void acadSetHandlers(get_sym_fn g, put_sym_fn p, invoke_fn i) { get_sym = g; put_sym = p; invoke = i; }
int acedGetSym(const void *name, void **result) { return get_sym(name, result); }
int acedPutSym(const void *name, void *value) { return put_sym(name, value); }
int acedInvoke(void *args, void **result) { return invoke(args, result); }
