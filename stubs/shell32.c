/* Stand-in for the Windows shell32 function that DialogRegistry.MakeAssociation declares, for Mono
   on Linux, where it is loaded as libshell32.dll.so beside the exe. There is no Explorer here to
   tell that the file associations changed, so it does nothing. */
void SHChangeNotify(int eventId, int flags, void *item1, void *item2)
{
}
