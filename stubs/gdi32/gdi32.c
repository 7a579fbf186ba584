/* Stand-in for Windows' Gdi32.dll, built as libGdi32.so so that Mono finds it for the
 * DllImport("Gdi32.dll") in src/Form1.vb. It holds the two members that Form1 calls,
 * CreateRoundRectRgn and DeleteObject, built on libgdiplus's flat GDI+ calls. The handle
 * CreateRoundRectRgn returns is a libgdiplus region (GpRegion*), which is what Mono's
 * Region.FromHrgn takes and copies. */

typedef void GpPath;
typedef void GpRegion;

int GdipCreatePath(int fillMode, GpPath **path);
int GdipAddPathArcI(GpPath *path, int x, int y, int width, int height, float startAngle, float sweepAngle);
int GdipClosePathFigure(GpPath *path);
int GdipDeletePath(GpPath *path);
int GdipCreateRegionPath(GpPath *path, GpRegion **region);
int GdipDeleteRegion(GpRegion *region);

/* The rectangle from (left, top) to (right, bottom), right and bottom edges left out, with
 * each corner rounded by an ellipse of widthEllipse by heightEllipse. Returns 0 on failure. */
void *CreateRoundRectRgn(int left, int top, int right, int bottom, int widthEllipse, int heightEllipse)
{
    GpPath *path = 0;
    GpRegion *region = 0;
    if (GdipCreatePath(0, &path) != 0)
        return 0;
    GdipAddPathArcI(path, left, top, widthEllipse, heightEllipse, 180, 90);
    GdipAddPathArcI(path, right - widthEllipse, top, widthEllipse, heightEllipse, 270, 90);
    GdipAddPathArcI(path, right - widthEllipse, bottom - heightEllipse, widthEllipse, heightEllipse, 0, 90);
    GdipAddPathArcI(path, left, bottom - heightEllipse, widthEllipse, heightEllipse, 90, 90);
    GdipClosePathFigure(path);
    if (GdipCreateRegionPath(path, &region) != 0)
        region = 0;
    GdipDeletePath(path);
    return region;
}

/* Deletes a region made by CreateRoundRectRgn. Returns nonzero on success. */
int DeleteObject(void *handle)
{
    return GdipDeleteRegion(handle) == 0;
}
