/* Part of the native stand-in library (libcomhost.so). Stands in for Windows' Ole32.dll: CoRegisterMessageFilter, as 030's MessageFilter calls it.
   Keeps one message filter per thread, hands back the one it replaces; answers S_OK. */
typedef struct Unknown Unknown;
typedef struct {
	long (*QueryInterface)(Unknown *self, const void *iid, void **out);
	unsigned long (*AddRef)(Unknown *self);
	unsigned long (*Release)(Unknown *self);
} UnknownVtbl;
struct Unknown { const UnknownVtbl *vtbl; };

static __thread Unknown *filter;

int CoRegisterMessageFilter(Unknown *newFilter, Unknown **oldFilter)
{
	if (newFilter)
		newFilter->vtbl->AddRef(newFilter);
	if (oldFilter)
		*oldFilter = filter;
	else if (filter)
		filter->vtbl->Release(filter);
	filter = newFilter;
	return 0;
}
