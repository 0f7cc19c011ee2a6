/*
 * Stand-in (not the real thing) for kernel32.dll's CreateFileA and CloseHandle, the two functions
 * that ImpressaoMatricial calls to reach a printer on an LPT port. There is no parallel port here:
 * the port name opens, for appending, a file of that name in the working directory, which plays
 * the printer. Mono's FileStream(IntPtr) accepts only handles that Mono opened itself, so the file
 * is opened through Mono's embedding API (System.IO.File.Open) and the FileStream's handle is
 * returned; the stream is kept alive until CloseHandle closes it.
 * Ralbeza.Generico.dll.config maps the two functions here; the build makes the library with gcc.
 */
#include <stdint.h>
#include <mono/jit/jit.h>
#include <mono/metadata/appdomain.h>
#include <mono/metadata/class.h>
#include <mono/metadata/object.h>

#define MAXIMO 16

static struct { intptr_t handle; uint32_t gchandle; } abertos[MAXIMO];

static MonoObject *invoca(MonoObject *obj, MonoMethod *metodo, void **args)
{
	MonoObject *excecao = NULL;
	MonoObject *resultado = mono_runtime_invoke(metodo, obj, args, &excecao);
	return excecao ? NULL : resultado;
}

int CreateFileA(const char *nome, int acesso, int compartilha, int seguranca, int disposicao, int atributos, int modelo)
{
	MonoImage *corlib = mono_get_corlib();
	MonoMethod *abre = mono_class_get_method_from_name(mono_class_from_name(corlib, "System.IO", "File"), "Open", 4);
	int modo = 6 /* FileMode.Append */, escrita = 2 /* FileAccess.Write */, partilha = 3 /* FileShare.ReadWrite */, i;
	void *args[4] = { mono_string_new(mono_domain_get(), nome), &modo, &escrita, &partilha };
	MonoObject *arquivo = invoca(NULL, abre, args), *seguro, *valor;
	if (!arquivo)
		return -1;
	seguro = invoca(arquivo, mono_property_get_get_method(mono_class_get_property_from_name(mono_object_get_class(arquivo), "SafeFileHandle")), NULL);
	valor = seguro ? invoca(seguro, mono_class_get_method_from_name(mono_class_from_name(corlib, "System.Runtime.InteropServices", "SafeHandle"), "DangerousGetHandle", 0), NULL) : NULL;
	for (i = 0; valor && i < MAXIMO; i++) {
		if (abertos[i].gchandle == 0) {
			abertos[i].handle = *(intptr_t *) mono_object_unbox(valor);
			abertos[i].gchandle = mono_gchandle_new(arquivo, 0);
			return (int) abertos[i].handle;
		}
	}
	return -1;
}

int CloseHandle(int handle)
{
	MonoMethod *fecha = mono_class_get_method_from_name(mono_class_from_name(mono_get_corlib(), "System.IO", "Stream"), "Close", 0);
	int i;
	for (i = 0; i < MAXIMO; i++) {
		if (abertos[i].gchandle != 0 && abertos[i].handle == handle) {
			MonoObject *arquivo = mono_gchandle_get_target(abertos[i].gchandle);
			invoca(arquivo, mono_object_get_virtual_method(arquivo, fecha), NULL);
			mono_gchandle_free(abertos[i].gchandle);
			abertos[i].gchandle = 0;
			return 1;
		}
	}
	return 0;
}
