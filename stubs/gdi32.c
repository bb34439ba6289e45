/* Stand-in for gdi32's GetDeviceCaps, a Windows DLL that Mono can't load: it answers for one
   virtual printer, A4 at 600 dpi with 100 device units (4.23 mm) unprintable at each edge, and
   for the indices that Print_PHYSICAL asks for. SellaVia.dll.config maps gdi32 to it. */
#define DPI 600
#define PHYSICAL_WIDTH 4961  /* 210 mm */
#define PHYSICAL_HEIGHT 7016 /* 297 mm */
#define OFFSET 100

int GetDeviceCaps(void *hdc, int index)
{
    (void)hdc;
    switch (index) {
    case 4:   /* HORZSIZE, the printable width in mm */
        return (PHYSICAL_WIDTH - 2 * OFFSET) * 254 / (DPI * 10);
    case 6:   /* VERTSIZE, the printable height in mm */
        return (PHYSICAL_HEIGHT - 2 * OFFSET) * 254 / (DPI * 10);
    case 88:  /* LOGPIXELSX */
    case 90:  /* LOGPIXELSY */
        return DPI;
    case 110: /* PHYSICALWIDTH */
        return PHYSICAL_WIDTH;
    case 111: /* PHYSICALHEIGHT */
        return PHYSICAL_HEIGHT;
    case 112: /* PHYSICALOFFSETX */
    case 113: /* PHYSICALOFFSETY */
        return OFFSET;
    }
    return 0;
}
