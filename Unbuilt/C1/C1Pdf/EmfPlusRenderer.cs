/*
 * Converts the records of a Windows enhanced metafile into drawing calls on a C1PdfDocument.
 * PlayMetafile hands the metafile to Draw, and each record then comes back through
 * ProcMetaRecords, which decodes its bytes and sends it to a handler. The handlers share the
 * current pen, brush, font, text colors and alignment, current position, clip rectangle and an
 * object table of created GDI objects. Mapping-mode, extent, world-transform and save/restore
 * records are replayed on the device context in _mfhWnd. This lets ToPdfPoint run each coordinate
 * through LPtoDP and then scale it to points. Clipped drawing is wrapped in PDF q/Q pairs by
 * ClipScope.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.Collections;
using System.Text;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.IO;

namespace C1.C1Pdf
{
    /// <summary>
    /// Rozbiera metaplik EMF i rysuje go w PDF.
    /// </summary>
    internal partial class EmfPlusRenderer
    {
        /// <summary>
        /// GDI entry points used to replay state, mapping and transform records on _mfhWnd. LPtoDP
        /// can then convert logical metafile coordinates exactly as GDI would.
        /// </summary>
        [DllImport("GDI32.DLL", EntryPoint = "SaveDC")]
        static extern IntPtr ctSaveDC(IntPtr hdc);

        [DllImport("GDI32.DLL", EntryPoint = "RestoreDC")]
        static extern IntPtr ctRestoreDC(IntPtr hdc, int iSaved);

        [DllImport("GDI32.DLL", EntryPoint = "GetTextAlign")]
        static extern int ctGetTextAlign(IntPtr hdc);

        [DllImport("GDI32.DLL", EntryPoint = "GetTextColor")]
        static extern int ctGetTextColor(IntPtr hdc);

        [DllImport("GDI32.DLL", EntryPoint = "GetBkColor")]
        static extern int ctGetBkColor(IntPtr hdc);

        [DllImport("GDI32.DLL", EntryPoint = "SetTextAlign")]
        static extern int ctSetTextAlign(IntPtr hdc, int mode);

        [DllImport("GDI32.DLL", EntryPoint = "SetTextColor")]
        static extern int ctSetTextColor(IntPtr hdc, int color);

        [DllImport("GDI32.DLL", EntryPoint = "SetBkColor")]
        static extern int ctSetBkColor(IntPtr hdc, int color);

        [DllImport("GDI32.DLL", EntryPoint = "SetWorldTransform")]
        static extern int ctSetWorldTransform(IntPtr hdc, float[] pXform);

        [DllImport("GDI32.DLL", EntryPoint = "ModifyWorldTransform")]
        static extern int ctModifyWorldTransform(IntPtr hdc, float[] pXform, int mode);

        [DllImport("GDI32.DLL", EntryPoint = "SetGraphicsMode")]
        static extern int ctSetGraphicsMode(IntPtr hdc, int mode);

        [DllImport("GDI32.DLL", EntryPoint = "GetGraphicsMode")]
        static extern int ctGetGraphicsMode(IntPtr hdc);

        [DllImport("GDI32.DLL", EntryPoint = "ScaleViewportExtEx")]
        static extern int ctScaleViewportExtEx(IntPtr hdc, int x1, int x2, int y1, int y2, IntPtr res);

        [DllImport("GDI32.DLL", EntryPoint = "ScaleWindowExtEx")]
        static extern int ctScaleWindowExtEx(IntPtr hdc, int x1, int x2, int y1, int y2, IntPtr res);

        [DllImport("GDI32.DLL", EntryPoint = "SetViewportExtEx")]
        static extern int ctSetViewportExtEx(IntPtr hdc, int x, int y, IntPtr res);

        [DllImport("GDI32.DLL", EntryPoint = "SetWindowExtEx")]
        static extern int ctSetWindowExtEx(IntPtr hdc, int x, int y, IntPtr res);

        [DllImport("GDI32.DLL", EntryPoint = "SetViewportOrgEx")]
        static extern int ctSetViewportOrgEx(IntPtr hdc, int x, int y, IntPtr res);

        [DllImport("GDI32.DLL", EntryPoint = "SetWindowOrgEx")]
        static extern int ctSetWindowOrgEx(IntPtr hdc, int x, int y, IntPtr res);

        [DllImport("GDI32.DLL", EntryPoint = "SetMapMode")]
        static extern IntPtr ctSetMapMode(IntPtr hdc, int mode);

        [DllImport("GDI32.DLL", EntryPoint = "LPtoDP")]
        static extern IntPtr ctLPtoDP(IntPtr hdc, ref Point pt, int count);

        /// <summary>
        /// ExtTextOut option flags from GDI, tested against the options field of the text records.
        /// </summary>
        const int ETO_OPAQUE = 2;
        const int ETO_CLIPPED = 4;
        const int ETO_PDY = 0x2000;

        const int ALTERNATE = 1;
        const int WINDING = 2;

        /// <summary>
        /// GDI text alignment flags. TA_CENTER (6) contains the TA_RIGHT bit (2), so DrawString
        /// must test for centering before right alignment.
        /// </summary>
        const int TA_NOUPDATECP = 0;
        const int TA_LEFT = 0;
        const int TA_UPDATECP = 1;
        const int TA_RIGHT = 2;
        const int TA_CENTER = 6;
        const int TA_BOTTOM = 8;
        const int TA_BASELINE = 24;

        const int COMBR_MASK = 0xf;
        const int COMBR_INTERSECT = 0;
        const int COMBR_UNION = 1;
        const int COMBR_XOR = 2;
        const int COMBR_DIFF = 3;
        const int COMBR_COPY = 4;
        const int COMBR_MIN = 5;

        const int MM_TEXT = 1;
        const int FW_BOLD = 700;

        /// <summary>
        /// GDI graphics modes. Only GM_ADVANCED is compared, in DoTransformRecord, to decide
        /// whether the world transform has to be applied by hand.
        /// </summary>
        const int GM_COMPATIBLE = 1;
        const int GM_ADVANCED = 2;

        const int MWT_IDENTITY = 1;
        const int MWT_LEFTMULTIPLY = 2;

        /// <summary>
        /// Arc direction values carried by the SetArcDirection record; only AD_CLOCKWISE is
        /// compared.
        /// </summary>
        const int AD_COUNTERCLOCKWISE = 1;
        const int AD_CLOCKWISE = 2;

        /// <summary>
        /// Standard GDI raster operation codes, compared with the dwRop field of the blit records
        /// to choose between filling, drawing a bitmap or collecting a mask.
        /// </summary>
        private const int SRCCOPY = 0x00CC0020;
        private const int SRCPAINT = 0x00EE0086;
        private const int SRCAND = 0x008800C6;
        private const int SRCINVERT = 0x00660046;
        private const int SRCERASE = 0x00440328;
        private const int NOTSRCCOPY = 0x00330008;
        private const int NOTSRCERASE = 0x001100A6;
        private const int MERGECOPY = 0x00C000CA;
        private const int MERGEPAINT = 0x00BB0226;
        private const int PATCOPY = 0x00F00021;
        private const int PATPAINT = 0x00FB0A09;
        private const int PATINVERT = 0x005A0049;
        private const int DSTINVERT = 0x00550009;
        private const int BLACKNESS = 0x00000042;
        private const int WHITENESS = 0x00FF0062;

        C1PdfDocument _doc;
        /// <summary>
        /// Objects created by metafile records, keyed by the object index the record carries.
        /// EmfSelectObject looks them up here and EmfDeleteObject removes them.
        /// </summary>
        Hashtable _objTable;
        /// <summary>
        /// Divisor used with 72 to turn device units into points, per axis. With _transf.X = 96, a
        /// device x of 96 becomes 72.
        /// </summary>
        PointF _transf;
        Metafile _mf;

        /// <summary>
        /// When set, DrawString clips unclipped text to its bounds just as if a preceding
        /// EmfIntersectClipRect had been seen.
        /// </summary>
        bool _streamOwnerCmf;
        /// <summary>
        /// Optional scale and offset used by TransformRectangle: index 0 and 1 scale x and y, index
        /// 2 and 3 add to x and y.
        /// </summary>
        float[] _transformCorrection;
        /// <summary>
        /// World transform kept by hand when the DC is not in advanced mode. ToPdfPoint applies it
        /// after LPtoDP, and RestoreDC clears it.
        /// </summary>
        float[] _transform;

        /// <summary>
        /// Callback delegate built once in the constructor and held in a field, so the same
        /// instance stays referenced for the whole enumeration.
        /// </summary>
        Graphics.EnumerateMetafileProc _EnumRecordsProc;
        /// <summary>
        /// Type of the previously handled record. ProcMetaRecords stores it after each record, so
        /// while a record is being handled it still names the one before.
        /// </summary>
        EmfPlusRecordType _FRecordType;

        /// <summary>
        /// Current clip rectangle in point coordinates, with RectangleF.Empty meaning no clipping.
        /// It is set by the clip records and cleared by BeginPath and RestoreDC.
        /// </summary>
        RectangleF _clientRect;

        /// <summary>
        /// Currently selected font, pen and brush, replaced by EmfSelectObject with whatever object
        /// of that type the index resolves to.
        /// </summary>
        PdfFont _font;
        Pen _pen;
        Brush _brush;
        int _textAlign;
        SolidBrush _txtColorBrush;
        SolidBrush _txtBkColorBrush;

        /// <summary>
        /// GDI current position. It is set by MoveToEx and advanced by LineTo and the "To" polyline
        /// and bezier records.
        /// </summary>
        PointF _lastPoint;

        bool _clockwise;
        /// <summary>
        /// Whether CloseFigure was seen since the last BeginPath; it is passed to the path drawing
        /// calls.
        /// </summary>
        bool _figureClosed;

        /// <summary>
        /// Monochrome image from an SRCAND blit, held until the next drawn bitmap combines with or
        /// replaces it.
        /// </summary>
        ImageObject _maskImage;

        /// <summary>
        /// Stock object table, static and built lazily, so one table is shared by every renderer.
        /// </summary>
        static Hashtable _penTable;
        /// <summary>
        /// Device context handle that receives all replayed state and mapping calls and that is
        /// used for coordinate conversion.
        /// </summary>
        IntPtr _mfhWnd;

        /// <summary>
        /// Konstruktor.
        /// </summary>
        internal EmfPlusRenderer(C1PdfDocument doc)
        {
            _doc = doc;
            // The delegate is created only here, so every enumeration reuses the same
            // ProcMetaRecords instance.
            _EnumRecordsProc = new Graphics.EnumerateMetafileProc(ProcMetaRecords);
        }

        internal void PlayMetafile(Metafile mf)
        {
            // Plays the metafile through Draw with a false flag and a null third argument.
            Draw(mf, false, null);
        }

        //Jezeli Metafile nie jest w formacie EMF to go w takim formacie tworzy.
        private static Metafile MakeEmfPlus(Metafile mf)
        {
            // Only metafiles whose header type is plain Emf are returned as they are. Any other
            // type is redrawn into a fresh EMF-only metafile so the record callback sees classic
            // GDI records.
            if (mf.GetMetafileHeader().Type != MetafileType.Emf)
            {
                // The new frame is sized in points from GetMetafileSize and recorded against a
                // temporary device context.
                SizeF sz = C1PdfDocument.GetMetafileSize(mf);
                RectangleF rcBounds = new RectangleF(PointF.Empty, sz);

                using (TempDevice ano = new TempDevice(false))
                {
                    Metafile msCopy = new Metafile(ano.Hdc, rcBounds, MetafileFrameUnit.Point, EmfType.EmfOnly);
                    using (Graphics g = Graphics.FromImage(msCopy))
                    {
                        // The source is drawn at its own Size into the new frame. The caller then
                        // receives the new metafile in place of the original, which is not
                        // disposed here.
                        rcBounds = new RectangleF(PointF.Empty, mf.Size);
                        g.DrawImage(mf, rcBounds);
                    }
                    mf = msCopy;
                }
            }
            return mf;
        }

        //Funkcja jest wolana dla kazdego rekordu metapliku
        private bool ProcMetaRecords(EmfPlusRecordType recordType, int flags, int dataSize, IntPtr dataPointer, PlayRecordCallback callback)
        {
            // The native record data is copied into a managed buffer so it can be read with a
            // BinaryReader. Records without data leave br null, and only handlers that read
            // nothing, such as the path records, can then run safely.
            System.IO.BinaryReader br = null;
            byte[] data = null;
            if (dataPointer != IntPtr.Zero && dataSize > 0)
            {
                data = new byte[dataSize];
                Marshal.Copy(dataPointer, data, 0, dataSize);
                br = new System.IO.BinaryReader(new System.IO.MemoryStream(data));
            }

            if (_doc.UserEmfPlusRecord != null)
            {
                // The user hook sees the record first. The reader is rewound afterwards so
                // built-in handling starts from byte zero, and a false result skips the built-in
                // handling while enumeration continues.
                bool res = _doc.UserEmfPlusRecord(_doc, this, recordType, flags, br);
                if (br != null)
                    br.BaseStream.Position = 0;
                if (res == false)
                    return true;
            }

            switch (recordType)
            {
                case EmfPlusRecordType.EmfGdiComment:
                    DoCommentRecord(br);
                    break;
                case EmfPlusRecordType.EmfIntersectClipRect:
                    // Handled by replacing the clip rectangle rather than intersecting it with the
                    // previous one.
                    _clientRect = ReadRectangle(br);
                    break;
                case EmfPlusRecordType.EmfExtSelectClipRgn:
                    {
                        // The field read here is the region data size, and the skipped integer is
                        // the combine mode. A zero size clears clipping.
                        int rgnDataSize = br.ReadInt32();
                        br.ReadInt32();
                        if (rgnDataSize == 0)
                            _clientRect = RectangleF.Empty;
                        else
                        {
                            // These four integers are the region header's size, type, rectangle
                            // count and buffer size, skipped to reach the header's bounding
                            // rectangle, which becomes the clip.
                            br.ReadInt32();
                            br.ReadInt32();
                            br.ReadInt32();
                            br.ReadInt32();
                            _clientRect = ReadRectangle(br);
                        }
                        break;
                    }
                case EmfPlusRecordType.EmfExtTextOutA:
                    DrawString(br, false);
                    break;
                case EmfPlusRecordType.EmfExtTextOutW:
                    DrawString(br, true);
                    break;

                case EmfPlusRecordType.EmfStretchDIBits:
                    {
                        // Fields are read in StretchDIBits order: the bounds, the destination
                        // point, the source point and size (skipped), the bitmap info and bits
                        // offsets and sizes, the usage (skipped), the raster operation and finally
                        // the destination size.
                        RectangleF bounds = ReadScaledRectangle(br);

                        PointF pnt = ReadPoint(br);
                        ReadPoint(br);
                        ReadSize(br);

                        int offBmi = br.ReadInt32();
                        int cbBmi = br.ReadInt32();
                        int offBits = br.ReadInt32();
                        int cbBits = br.ReadInt32();
                        br.ReadInt32();
                        int rop = br.ReadInt32();

                        SizeF szFrame = ReadSize(br);

                        RectangleF rc = new RectangleF(pnt, szFrame);
                        DrawBitmap(br, data, rc, bounds, rop, offBmi, cbBmi, offBits, cbBits);
                        break;
                    }

                case EmfPlusRecordType.EmfStretchBlt:
                    {
                        // StretchBlt order: bounds, destination point and size, raster operation,
                        // source point, source transform and background color (skipped), usage
                        // (skipped), the bitmap offsets and sizes, and the source size (skipped).
                        RectangleF bounds = ReadScaledRectangle(br);
                        PointF pnt = ReadPoint(br);
                        SizeF szFrame = ReadSize(br);
                        int rop = br.ReadInt32();
                        ReadPoint(br);
                        ReadTransform(br);
                        br.ReadInt32();
                        br.ReadInt32();
                        int offBmi = br.ReadInt32();
                        int cbBmi = br.ReadInt32();
                        int offBits = br.ReadInt32();
                        int cbBits = br.ReadInt32();
                        ReadSize(br);

                        RectangleF rc = new RectangleF(pnt, szFrame);
                        // A PATCOPY blit without a bitmap is a rectangle filled with the current
                        // brush.
                        if (rop == PATCOPY && cbBmi == 0)
                        {
                            using (new ClipScope(this))
                            {
                                _doc.FillRectangle(_brush, rc);
                            }
                        }
                        // A bitmap is drawn only for SRCCOPY or SRCPAINT and only when the record
                        // carries bitmap info.
                        if (rop == SRCCOPY || rop == SRCPAINT)
                        {
                            if (offBmi != 0)
                                DrawBitmap(br, data, rc, bounds, rop, offBmi, cbBmi, offBits, cbBits);
                        }
                        break;
                    }

                case EmfPlusRecordType.EmfBitBlt:
                    {
                        // BitBlt has the same layout as StretchBlt without the trailing source
                        // size. Only the bitmap info size is kept, so only a bitmap-free PATCOPY
                        // fill is drawn.
                        RectangleF rc = ReadScaledRectangle(br);
                        PointF pnt = ReadPoint(br);
                        SizeF szFrame = ReadSize(br);
                        int rop = br.ReadInt32();
                        ReadPoint(br);
                        ReadTransform(br);
                        br.ReadInt32();
                        br.ReadInt32();
                        br.ReadInt32();
                        int cbBmi = br.ReadInt32();
                        br.ReadInt32();
                        br.ReadInt32();

                        rc = new RectangleF(pnt, szFrame);
                        if (rop == PATCOPY && cbBmi == 0)
                        {
                            using (new ClipScope(this))
                            {
                                _doc.FillRectangle(_brush, rc);
                            }
                        }
                        break;
                    }

                case EmfPlusRecordType.EmfCreateBrushIndirect:
                    {
                        int objId = br.ReadInt32();
                        // Each create record stores its object under the index it carries.
                        // Hashtable.Add throws if that index is already present.
                        _objTable.Add(objId, DoSolidBrush(br));
                        break;
                    }
                case EmfPlusRecordType.EmfCreatePen:
                    {
                        int objId = br.ReadInt32();
                        _objTable.Add(objId, DoSolidPen(br));
                        break;
                    }
                case EmfPlusRecordType.EmfExtCreatePen:
                    {
                        int objId = br.ReadInt32();
                        _objTable.Add(objId, DoHatchPen(br));
                        break;
                    }
                case EmfPlusRecordType.EmfExtCreateFontIndirect:
                    {
                        int objId = br.ReadInt32();
                        _objTable.Add(objId, ToFont(br));
                        break;
                    }
                // Monochrome and DIB pattern brushes are not decoded: the current brush is stored
                // under the new index instead.
                case EmfPlusRecordType.EmfCreateMonoBrush:
                case EmfPlusRecordType.EmfCreateDibPatternBrushPt:
                    {
                        int objId = br.ReadInt32();
                        _objTable.Add(objId, _brush);
                        break;
                    }
                case EmfPlusRecordType.EmfSelectObject:
                    {
                        int objId = br.ReadInt32();
                        // An index with its high bit set refers to a stock object; other indexes
                        // come from the object table. Stock fonts are plain Font objects, not
                        // PdfFont, so selecting one leaves _font unchanged. A missing index yields
                        // null and changes nothing.
                        object obj = (objId & 0x80000000L) != 0 ? GetStockObject(objId) : _objTable[objId];
                        if (obj is PdfFont)
                            _font = (PdfFont)obj;
                        if (obj is Brush)
                            _brush = (Brush)obj;
                        if (obj is Pen)
                            _pen = (Pen)obj;
                        break;
                    }
                case EmfPlusRecordType.EmfDeleteObject:
                    {
                        int objId = br.ReadInt32();
                        // Removing the entry does not clear _pen, _brush or _font, so a deleted
                        // object that is still selected keeps being used.
                        if (_objTable.Contains(objId))
                            _objTable.Remove(objId);
                        break;
                    }

                case EmfPlusRecordType.EmfSetTextColor:
                    // The record holds a GDI color value, converted with FromWin32.
                    _txtColorBrush = new SolidBrush(ColorTranslator.FromWin32(br.ReadInt32()));
                    break;

                case EmfPlusRecordType.EmfSetBkColor:
                    _txtBkColorBrush = new SolidBrush(ColorTranslator.FromWin32(br.ReadInt32()));
                    break;

                case EmfPlusRecordType.EmfSetTextAlign:
                    _textAlign = br.ReadInt32();
                    break;

                case EmfPlusRecordType.EmfMoveToEx:
                    _lastPoint = ReadPoint(br);
                    break;

                case EmfPlusRecordType.EmfLineTo:
                    // The line runs from the current position, which then moves to the end point.
                    using (new ClipScope(this))
                    {
                        PointF pt = ReadPoint(br);
                        _doc.DrawLine(_pen, _lastPoint, pt);
                        _lastPoint = pt;
                    }
                    break;

                case EmfPlusRecordType.EmfRectangle:
                    using (new ClipScope(this))
                    {
                        RectangleF _rect2 = ReadRectangle(br);
                        // The shape is filled first and then stroked, so the outline stays on top
                        // of the fill.
                        _doc.FillRectangle(_brush, _rect2);
                        _doc.DrawRectangle(_pen, _rect2);
                    }
                    break;

                case EmfPlusRecordType.EmfEllipse:
                    using (new ClipScope(this))
                    {
                        RectangleF _rect2 = ReadRectangle(br);
                        _doc.FillEllipse(_brush, _rect2);
                        _doc.DrawEllipse(_pen, _rect2);
                    }
                    break;

                case EmfPlusRecordType.EmfRoundRect:
                    using (new ClipScope(this))
                    {
                        RectangleF _rect4 = ReadRectangle(br);
                        SizeF szRound = ReadSize(br);
                        // GDI gives the full width and height of the corner ellipse, while the
                        // document expects radii. A 20 by 10 corner size becomes 10 by 5.
                        szRound.Width /= 2;
                        szRound.Height /= 2;
                        _doc.FillRectangle(_brush, _rect4, szRound);
                        _doc.DrawRectangle(_pen, _rect4, szRound);
                    }
                    break;

                case EmfPlusRecordType.EmfPie:
                    DrawPie(br, true, true);
                    break;

                case EmfPlusRecordType.EmfChord:
                    DrawPie(br, false, true);
                    break;

                case EmfPlusRecordType.EmfRoundArc:
                case EmfPlusRecordType.EmfArcTo:
                    DrawPie(br, false, false);
                    break;

                case EmfPlusRecordType.EmfSetArcDirection:
                    // Any value other than AD_CLOCKWISE selects counterclockwise arcs.
                    _clockwise = br.ReadInt32() == AD_CLOCKWISE;
                    break;

                // path record calls
                case EmfPlusRecordType.EmfBeginPath:
                case EmfPlusRecordType.EmfEndPath:
                case EmfPlusRecordType.EmfCloseFigure:
                case EmfPlusRecordType.EmfFillPath:
                case EmfPlusRecordType.EmfStrokeAndFillPath:
                case EmfPlusRecordType.EmfStrokePath:
                case EmfPlusRecordType.EmfSelectClipPath:
                case EmfPlusRecordType.EmfAbortPath:
                    DoPathRelatedCalls(recordType);
                    break;

                // draw polygons
                case EmfPlusRecordType.EmfPolygon:
                    DrawPolygon(br, false, true, false);
                    break;

                case EmfPlusRecordType.EmfPolyline:
                    DrawPolygon(br, false, false, false);
                    break;

                case EmfPlusRecordType.EmfPolyLineTo:
                    DrawPolygon(br, false, false, true);
                    break;

                case EmfPlusRecordType.EmfPolygon16:
                    DrawPolygon(br, true, true, false);
                    break;

                case EmfPlusRecordType.EmfPolyline16:
                    DrawPolygon(br, true, false, false);
                    break;

                case EmfPlusRecordType.EmfPolylineTo16:
                    DrawPolygon(br, true, false, true);
                    break;

                case EmfPlusRecordType.EmfPolyPolygon:
                    DrawLinesPoly(br, false, true);
                    break;

                case EmfPlusRecordType.EmfPolyPolyline:
                    DrawLinesPoly(br, false, false);
                    break;

                case EmfPlusRecordType.EmfPolyPolygon16:
                    DrawLinesPoly(br, true, true);
                    break;

                case EmfPlusRecordType.EmfPolyPolyline16:
                    DrawLinesPoly(br, true, false);
                    break;

                case EmfPlusRecordType.EmfPolyBezier:
                    DrawBeziers(br, false, false);
                    break;

                case EmfPlusRecordType.EmfPolyBezierTo:
                    DrawBeziers(br, false, true);
                    break;

                case EmfPlusRecordType.EmfPolyBezier16:
                    DrawBeziers(br, true, false);
                    break;

                case EmfPlusRecordType.EmfPolyBezierTo16:
                    DrawBeziers(br, true, true);
                    break;

                case EmfPlusRecordType.EmfSetPolyFillMode:
                    {
                        // Only ALTERNATE gives alternate fill; every other value is treated as
                        // winding.
                        FillMode fillMode = br.ReadInt32() == ALTERNATE ? FillMode.Alternate : FillMode.Winding;
                        _doc.SetFillMode(fillMode);
                        break;
                    }

                case EmfPlusRecordType.EmfSaveDC:
                case EmfPlusRecordType.EmfRestoreDC:
                    // Save and restore go through the real DC so that its mapping state stays in
                    // step with the metafile.
                    DoDcStateRecord(recordType, br);
                    break;

                case EmfPlusRecordType.EmfSetWorldTransform:
                case EmfPlusRecordType.EmfModifyWorldTransform:
                    DoTransformRecord(recordType, br);
                    break;

                case EmfPlusRecordType.EmfSetWindowExtEx:
                case EmfPlusRecordType.EmfSetWindowOrgEx:
                case EmfPlusRecordType.EmfSetViewportExtEx:
                case EmfPlusRecordType.EmfSetViewportOrgEx:
                case EmfPlusRecordType.EmfScaleViewportExtEx:
                case EmfPlusRecordType.EmfScaleWindowExtEx:
                    // Extent and origin records are replayed on the DC so that later LPtoDP calls
                    // in ToPdfPoint reflect them.
                    DoExtentRecord(recordType, br);
                    break;

                case EmfPlusRecordType.EmfSetMapMode:
                    DoMapModeRecord(br);
                    break;
            }

            // Remembered so the next record, notably a text record, can tell what came directly
            // before it. The method always returns true, so enumeration never stops early.
            _FRecordType = recordType;
            return true;
        }

        private void DoPathRelatedCalls(EmfPlusRecordType recordType)
        {
            switch (recordType)
            {
                // Starting a path drops the clip rectangle and the closed-figure flag, and the
                // path is opened with the current pen and brush.
                case EmfPlusRecordType.EmfBeginPath:
                    _figureClosed = false;
                    _clientRect = RectangleF.Empty;
                    _doc.BeginPath(_pen, _brush);
                    break;
                case EmfPlusRecordType.EmfEndPath:
                    _doc.EndPath();
                    break;
                case EmfPlusRecordType.EmfCloseFigure:
                    _figureClosed = true;
                    break;
                case EmfPlusRecordType.EmfStrokePath:
                    // DrawPath's second and third arguments choose fill and stroke; the first
                    // passes whether CloseFigure was seen.
                    _doc.DrawPath(_figureClosed, false, true);
                    break;
                case EmfPlusRecordType.EmfFillPath:
                    _doc.DrawPath(_figureClosed, true, false);
                    break;
                case EmfPlusRecordType.EmfStrokeAndFillPath:
                    _doc.DrawPath(_figureClosed, true, true);
                    break;
                case EmfPlusRecordType.EmfSelectClipPath:
                    // A clip path is finished with neither fill nor stroke.
                    _doc.DrawPath(false, false, false);
                    break;
                case EmfPlusRecordType.EmfFlattenPath:
                case EmfPlusRecordType.EmfWidenPath:
                    break;
            }
        }

        private void DoCommentRecord(System.IO.BinaryReader br)
        {
            // The first integer is the comment data size. Comments shorter than 20 bytes cannot
            // hold the identifier, the rectangle and a character count, so they are ignored.
            int fl = br.ReadInt32();
            if (fl < 20)
                return;

            uint ctrlID = br.ReadUInt32();

            // Only comments carrying this identifier are handled; any other comment is skipped.
            if (ctrlID != 0x88880001)
                return;

            RectangleF rcBounds = ReadRectangle(br);

            // A character count follows, and the text is read as twice that many bytes of UTF-16.
            int cch = br.ReadInt32();

            byte[] bt = br.ReadBytes(2 * cch);

            int rv;
            string srv = Encoding.Unicode.GetString(bt);

            // The bounds pass through TransformRectangle before use, so they follow
            // _transformCorrection when it is set.
            rcBounds = TransformRectangle(rcBounds);
            string[] sv;

            if (srv.StartsWith("%PDFHdr|"))
            {
                try
                {
                    // The integer after the first bar is passed to AddBookmark, and every later
                    // piece is rejoined with bars so bars inside the title survive. For example
                    // "%PDFHdr|1|A|B" gives 1 and "A|B". Parse or index failures are swallowed.
                    sv = srv.Split('|');
                    rv = int.Parse(sv[1]);
                    string bookmark = sv[2];
                    for (int _i = 3; _i < sv.Length; _i++)
                        bookmark += "|" + sv[_i];
                    _doc.AddBookmark(bookmark, rv, rcBounds.Y);
                }
                catch { }
                return;
            }

            if (srv.StartsWith("%PDFLink|"))
            {
                // A link needs non-empty text after the first bar; anything after a second bar is
                // ignored.
                string[] splt = srv.Split('|');
                string strLink = splt.Length > 1 ? splt[1] : string.Empty;

                if (strLink.Length > 0)
                {
                    _doc.AddLink(strLink, rcBounds);
                    return;
                }
            }
            else if (srv.StartsWith("%PDFName|"))
            {
                string[] splt = srv.Split('|');
                string strTarget = splt.Length > 1 ? splt[1] : string.Empty;

                if (strTarget.Length > 0)
                {
                    _doc.AddTarget(strTarget, rcBounds);
                }
            }
        }

        private void DrawString(System.IO.BinaryReader br, bool unicode)
        {
            // The ExtTextOut record fields are read in order: the bounds, the graphics mode and
            // two scale factors (skipped), the reference point, the character count, the string
            // offset, the options, the option rectangle and the offset of the spacing array.
            RectangleF layoutRect = ReadScaledRectangle(br);
            br.ReadInt32();
            br.ReadSingle();
            br.ReadSingle();
            PointF pos = ReadPoint(br);
            int stack = br.ReadInt32();
            int glyphs = br.ReadInt32();
            int descriptor = br.ReadInt32();
            RectangleF rc = ReadRectangle(br);
            int widths = br.ReadInt32();

            // With TA_UPDATECP set, the text is placed at the current position instead of the
            // record's reference point.
            if ((_textAlign & TA_UPDATECP) == TA_UPDATECP)
                pos = _lastPoint;

            int[] intWidths = null;
            // Offsets in the record count from the start of the record, which includes the 8-byte
            // type and size header that the data buffer lacks; hence the minus 8. The spacing
            // array is read only if the whole array fits inside the buffer.
            if (widths > 8 && widths - 8 + 4*stack <= br.BaseStream.Length)
            {
                intWidths = new int[stack];
                br.BaseStream.Position = widths -8;
                for (int _i=0;_i<stack;_i++)
                    intWidths[_i] = br.ReadInt32();
            }

            // The background is filled before the empty-string check, so an opaque record with no
            // characters still paints its rectangle.
            if ((descriptor & ETO_OPAQUE) != 0)
                _doc.FillRectangle(_txtBkColorBrush, rc);

            if (stack == 0)
                return;

            if ((descriptor & ETO_CLIPPED) != ETO_CLIPPED)
            {
                // Unclipped text is clipped anyway when _streamOwnerCmf is set or the previous
                // record was an IntersectClipRect. With no options at all it uses the record
                // bounds, and after an IntersectClipRect it uses the current clip rectangle.
                if (_streamOwnerCmf || _FRecordType == EmfPlusRecordType.EmfIntersectClipRect)
                {
                    if (descriptor == 0)
                        rc = layoutRect;
                    if (_FRecordType == EmfPlusRecordType.EmfIntersectClipRect)
                        rc = _clientRect;
                    descriptor = descriptor | ETO_CLIPPED;
                }
            }
            else
            {
                // For clipped text, the record bounds replace the option rectangle when they
                // contain it. The rectangle then grows by one unit in each direction.
                if (layoutRect.Contains(rc))
                    rc = layoutRect;
                rc.Height++;
                rc.Width++;
            }

            br.BaseStream.Position = glyphs - 8;
            string strText = string.Empty;

            if (unicode)
            {
                byte[] bText = br.ReadBytes(2 * stack);
                // Every UTF-16 character whose high byte is 0xF0 has that byte cleared, so U+F041
                // becomes U+0041.
                for (int ine = 1; ine < bText.Length; ine += 2)
                    if (bText[ine] == 0xf0)
                        bText[ine] = 0;

                strText = System.Text.Encoding.Unicode.GetString(bText);
            }
            else
            {
                byte[] bText = br.ReadBytes(stack);
                // Single-byte text is decoded with the system's default code page.
                strText = System.Text.Encoding.Default.GetString(bText);
            }

            // Whitespace-only text or a missing font ends the method here, before any q is
            // written, so no unmatched Q is emitted.
            if (strText.Trim().Length == 0 || _font == null)
                return;

            bool clipRectUsed = (descriptor & ETO_CLIPPED) != 0;
            bool transformed = _font.Rotation != 0f;

            // A q opens a saved graphics state whenever clipping or rotation will change it, and
            // the matching Q at the end restores it.
            if (clipRectUsed || transformed)
                _doc.Write("q ");

            if (clipRectUsed)
            {
                RectangleF clipPdfRect = _doc.ConvertRect(rc);
                // The PDF re W n sequence sets the clip to this rectangle without painting
                // anything.
                _doc.Write("{0} {1} {2} {3} re W n\r\n", _doc.FormatNumber(clipPdfRect.Left), _doc.FormatNumber(clipPdfRect.Top),
                    _doc.FormatNumber(clipPdfRect.Width), _doc.FormatNumber(clipPdfRect.Height));
            }

            if (_font.Rotation != 0f)
            {
                Matrix rotater = new Matrix();
                try 
                {
                    PointF rotationPoint = _doc.ConvertPoint(pos);
                
                    // The rotation is about the converted text position and is written as a cm
                    // matrix, so the text is drawn unrotated in the rotated space.
                    rotater.RotateAt(_font.Rotation, rotationPoint);

                    _doc.Write(
                        "{0} {1} {2} {3} {4} {5} cm\r\n",
                        _doc.FormatNumber(rotater.Elements[0]),
                        _doc.FormatNumber(rotater.Elements[1]),
                        _doc.FormatNumber(rotater.Elements[2]),
                        _doc.FormatNumber(rotater.Elements[3]),
                        _doc.FormatNumber(rotater.Elements[4]),
                        _doc.FormatNumber(rotater.Elements[5]));
                } 
                finally 
                {
                    if (rotater != null) rotater.Dispose();
                }
            }

            if (strText.Length > 0)
            {
                StringAlignment calAlignment = StringAlignment.Near;
                // Centering is tested first because TA_CENTER includes the TA_RIGHT bit. An
                // alignment of 6 gives Center, while 2 fails the center test ((2 & 6) is 2, not 6)
                // and gives Far.
                if ((_textAlign & TA_CENTER) == TA_CENTER)
                    calAlignment = StringAlignment.Center;
                else if ((_textAlign & TA_RIGHT) == TA_RIGHT)
                    calAlignment = StringAlignment.Far;

                // The flag is true when any bit of TA_BASELINE (24) is set, and it is passed to
                // DrawString as its last argument.
                bool bRTL = (_textAlign & TA_BASELINE) != 0;

                // Per-character widths are dropped when ETO_PDY is set, since the array then holds
                // x and y pairs. They are also dropped for non-left alignment, and when _transf.X
                // is below 900 divided by the font size: for a 10 point font the limit is 90, so a
                // _transf.X of 96 keeps them.
                if ((descriptor & ETO_PDY) != 0)
                    intWidths = null;
                if (calAlignment != StringAlignment.Near)
                    intWidths = null;
                if (_transf.X < 900f/_font.Font.Size)
                    intWidths = null;
                if (intWidths != null)
                {
                    // Text is split at spaces and each word is drawn at its own x. The x comes
                    // from the summed advance widths of all characters up to and including the
                    // space, measured from pos. With widths 10, 10 and 5 for "ab c", "c" starts at
                    // pos.X plus the converted size of 25.
                    System.Text.StringBuilder _sb = new System.Text.StringBuilder();
                    PointF _PointOfInsertion = pos;
                    int _widthGl = 0;
                    for (int _i=0;_i<strText.Length;_i++)
                    {
                        _widthGl += intWidths[_i];
                        if (strText[_i] == ' ')
                        {
                            if (_sb.Length > 0)
                            {
                                _doc.DrawString(_sb.ToString(), _font, _txtColorBrush, _PointOfInsertion, calAlignment, bRTL);
                            }
                            _sb.Length =0;
                            SizeF szch = ToPdfSize(new SizeF(_widthGl, 0f));
                            _PointOfInsertion.X = pos.X+szch.Width;
                        }
                        else
                            _sb.Append(strText[_i]);
                    }
                    if (_sb.Length > 0)
                        _doc.DrawString(_sb.ToString(), _font, _txtColorBrush, _PointOfInsertion, calAlignment, bRTL);
                }
                else
                    _doc.DrawString(strText, _font, _txtColorBrush, pos, calAlignment, bRTL);
            }

            if (clipRectUsed || transformed)
                // Q - âîññòàíàâëèâàåò ãðàôè÷åñêîå ñîñòîÿíèå, óñòàíîâëåííîå ïîñëåäíåé îïåðàöèåé q
                _doc.Write("Q\r\n");
        }

        private void DrawBitmap(System.IO.BinaryReader br, byte[] data, RectangleF destRect, RectangleF bounds, int rop, int offBmi, int cbBmi, int offBits, int cbBits)
        {
            // An invalid bitmap is skipped without touching the pending mask.
            ImageObject img = new ImageObject(br, data, offBmi, cbBmi, offBits, cbBits);
            if (!img.IsValid)
                return;

            // A monochrome SRCAND bitmap is not drawn but kept as a mask for the next bitmap.
            if (rop == SRCAND && img.IsMonochrome)
            {
                _maskImage = img;
                return;
            }

            // The mask only combines with a bitmap of the same size. SRCINVERT applies the mask to
            // the new image and releases the mask, while a monochrome SRCPAINT draws the mask
            // instead of the new image.
            if (_maskImage != null && img.Size == _maskImage.Size)
            {
                if (rop == SRCINVERT)
                {
                    img.ApplyMask(_maskImage);
                    _doc.ReleaseImage(_maskImage);
                }
                if (rop == SRCPAINT && img.IsMonochrome)
                    img = _maskImage;
            }

            _doc.DrawImage(img, destRect, bounds);
            // The pending mask is cleared after every drawn bitmap, whether or not it was used.
            _maskImage = null;
        }

        private void DrawPie(System.IO.BinaryReader br, bool isPie, bool fill)
        {
            RectangleF rc = ReadRectangle(br);
            PointF sp = ReadPoint(br);
            PointF ep = ReadPoint(br);

            // Angles are measured from the ellipse center with the x offset scaled by the aspect
            // ratio, so points on an ellipse map to circle angles. The ratio is 1 when rY is not
            // positive.
            float rX = rc.Width / 2;
            float rY = rc.Height / 2;
            float cX = rc.X + rX;
            float cY = rc.Y + rY;
            float asp = rY > 0 ? rY / rX : 1f;
            float ang1 = (float)Math.Atan2(sp.Y - cY, asp * (sp.X - cX));
            float ang2 = (float)Math.Atan2(ep.Y - cY, asp * (ep.X - cX));

            // Rounding to four decimals keeps nearly equal start and end angles from producing a
            // tiny stray sweep.
            ang1 = (float)Math.Round(ang1 * 180f / Math.PI, 4);
            ang2 = (float)Math.Round(ang2 * 180f / Math.PI, 4);

            // Clockwise arcs get a negative sweep and counterclockwise ones a positive sweep. For
            // example, start 0 and end 90 clockwise becomes end -270 with sweep -270, while start
            // 90 and end 0 counterclockwise becomes end 360 with sweep 270.
            if (_clockwise)
            {
                while (ang2 > ang1)
                    ang2 -= 360;
            }
            else
            {
                while (ang2 < ang1) ang2 += 360;
            }

            using (new ClipScope(this))
            {
                // Pie and chord records fill then stroke; arc records only stroke. A chord is
                // drawn with the arc calls.
                if (isPie)
                {
                    if (fill)
                        _doc.FillPie(_brush, rc, ang1, ang2 - ang1);
                    _doc.DrawPie(_pen, rc, ang1, ang2 - ang1);
                }
                else
                {
                    if (fill)
                        _doc.FillArc(_brush, rc, ang1, ang2 - ang1);
                    _doc.DrawArc(_pen, rc, ang1, ang2 - ang1);
                }
            }
        }

        private void DrawPolygon(System.IO.BinaryReader br, bool isInt, bool isPolygon, bool fromLastPoint)
        {
            // The bounds are skipped. The count is checked against the remaining bytes, 4 per
            // 16-bit point and 8 per 32-bit point, before any array is allocated.
            ReadRectangle(br);
            int count = br.ReadInt32();

            if (!HasRoomFor(br, count, isInt ? 4 : 8))
                return;

            // "To" records start from the current position, so one extra point is prepended and
            // the position then moves to the last point read.
            if (fromLastPoint)
                count++;

            PointF[] rvPoints = new PointF[count];
            int k = 0;

            if (fromLastPoint)
                rvPoints[k++] = _lastPoint;

            for (int _i = k; _i < count; _i++)
                rvPoints[_i] = isInt ? ReadPointInt16(br) : ReadPoint(br);

            using (new ClipScope(this))
            {
                if (isPolygon)
                {
                    _doc.FillPolygon(_brush, rvPoints);
                    _doc.DrawPolygon(_pen, rvPoints);
                }
                else
                    _doc.DrawLines(_pen, rvPoints);
            }

            if (fromLastPoint)
                _lastPoint = rvPoints[count - 1];
        }

        private void DrawLinesPoly(System.IO.BinaryReader br, bool isInt, bool isPolygon)
        {
            // Record layout: bounds (skipped), polygon count, total point count (skipped), one
            // count per polygon, then all points in sequence.
            ReadRectangle(br);
            int nObj = br.ReadInt32();
            br.ReadInt32();
            if (!HasRoomFor(br, nObj, 4))
                return;
            int[] points = new int[nObj];

            for (int _i = 0; _i < nObj; _i++)
                points[_i] = br.ReadInt32();

            PointF[] pts;

            using (new ClipScope(this))
            {
                for (int _i = 0; _i < nObj; _i++)
                {
                    int cnt = points[_i];
                    // Each polygon's count is checked against the remaining bytes separately. A
                    // shortfall stops the remaining polygons, while those already drawn stay.
                    if (!HasRoomFor(br, cnt, isInt ? 4 : 8))
                        return;
                    pts = new PointF[cnt];

                    for (int _j = 0; _j < cnt; _j++)
                        pts[_j] = isInt ? ReadPointInt16(br) : ReadPoint(br);

                    if (isPolygon)
                    {
                        _doc.FillPolygon(_brush, pts);
                        _doc.DrawPolygon(_pen, pts);
                    }
                    else
                        _doc.DrawLines(_pen, pts);
                }
            }
        }

        private void DrawBeziers(System.IO.BinaryReader br, bool isInt, bool itIsCurve)
        {
            ReadRectangle(br);
            int nMax = br.ReadInt32();

            if (!HasRoomFor(br, nMax, isInt ? 4 : 8))
                return;

            // As with DrawPolygon, the "To" variants prepend the current position and leave it at
            // the final point. All points go to DrawBeziers as one sequence.
            if (itIsCurve)
                nMax++;

            PointF[] points = new PointF[nMax];
            int k = 0;

            if (itIsCurve)
                points[k++] = _lastPoint;

            for (int _i = k; _i < points.Length; _i++)
                points[_i] = isInt ? ReadPointInt16(br) : ReadPoint(br);

            using (new ClipScope(this))
            {
                _doc.DrawBeziers(_pen, points);
            }

            if (itIsCurve)
                _lastPoint = points[points.Length-1];
        }

        private static bool HasRoomFor(System.IO.BinaryReader br, int count, int itemSize)
        {
            // The product is computed as a long so a large count cannot overflow, and negative
            // counts are rejected. A count of 3 eight-byte points needs at least 24 bytes left.
            return count >= 0 && (long)count * itemSize <= br.BaseStream.Length - br.BaseStream.Position;
        }

        internal RectangleF TransformRectangle(RectangleF rc)
        {
            // Without a correction the rectangle is returned unchanged.
            if (_transformCorrection == null){
                return rc;
            }

            // The correction is applied to the rectangle as ConvertRect gives it, scaling x and
            // width by entry 0 and y and height by entry 1, then adding offsets 2 and 3. The
            // result is passed through ConvertRect again.
            rc = _doc.ConvertRect(rc);
            rc.X = rc.X*_transformCorrection[0]+_transformCorrection[2];
            rc.Y = rc.Y*_transformCorrection[1]+_transformCorrection[3];
            rc.Width *= _transformCorrection[0];
            rc.Height *= _transformCorrection[1];
	
            return _doc.ConvertRect(rc);
        }

        internal RectangleF ReadScaledRectangle(System.IO.BinaryReader br)
        {
            // Bounds are in device units and are scaled straight to points without LPtoDP. The
            // extra 1 makes the inclusive right and bottom edges count. With _transf 96, device 0
            // to 95 becomes x 0 and width 72.
            float x1 = br.ReadInt32() * 72f / _transf.X;
            float y1 = br.ReadInt32() * 72f / _transf.Y;
            float x2 = br.ReadInt32() * 72f / _transf.X;
            float y2 = br.ReadInt32() * 72f / _transf.Y;
            return new RectangleF(x1, y1, (x2 - x1 + 1), (y2 - y1 + 1));
        }

        internal RectangleF ReadRectangle(System.IO.BinaryReader br)
        {   
            // Both corners go through ToPdfPoint and the size is their difference. Corners mapping
            // to (0,0) and (72,36) give a 72 by 36 rectangle, which is negative if the mapping
            // flips an axis.
            PointF pt = ReadPoint(br);
            PointF sz = ReadPoint(br);
            return new RectangleF(pt.X, pt.Y, sz.X - pt.X, sz.Y - pt.Y);
        }

        internal PointF ReadPoint(System.IO.BinaryReader br)
        {	
            // The point is read as two 32-bit integers; ReadPointInt16 reads 16-bit values for the
            // "16" records.
            Point pt = Point.Empty;
            pt.X = br.ReadInt32();
            pt.Y = br.ReadInt32();
            return ToPdfPoint(pt);
        }

        internal PointF ReadPointInt16(System.IO.BinaryReader br)
        {
            Point pt = Point.Empty;
            pt.X = br.ReadInt16();
            pt.Y = br.ReadInt16();
            return ToPdfPoint(pt);
        }

        internal SizeF ReadSize(System.IO.BinaryReader br)
        {
            // Subtracting the mapped origin removes translation, so only the scale of the mapping
            // affects the size.
            PointF pt0 = ToPdfPoint(PointF.Empty);
            PointF pt = ReadPoint(br);
            return new SizeF(pt.X - pt0.X, pt.Y - pt0.Y);
        }

        Brush DoSolidBrush(System.IO.BinaryReader br)
        {
            // The brush record holds style, color and hatch. Style 1 is the GDI hollow brush style
            // and becomes a transparent brush.
            int rf = br.ReadInt32();
            int clrSolid = br.ReadInt32();
            br.ReadInt32();

            Color brushColor = rf == 1 ?
                    Color.Transparent : ColorTranslator.FromWin32(clrSolid);
            return new SolidBrush(brushColor);
        }

        Pen DoSolidPen(System.IO.BinaryReader br)
        {
            // Only the x part of the pen width point is used, converted through ReadSize so
            // mapping scale applies.
            int penStyle = br.ReadInt32();
            SizeF sizePen = ReadSize(br);
            int penColor = br.ReadInt32();
            return GetDefPen( penColor, sizePen.Width, penStyle);
        }

        Pen DoHatchPen(System.IO.BinaryReader br)
        {
            // The four bitmap offset and size fields are skipped, then the pen style, width, brush
            // style (skipped), color, hatch and entry count (both skipped) are read.
            br.ReadInt32();
            br.ReadInt32();
            br.ReadInt32();
            br.ReadInt32();
            int penStyle = br.ReadInt32();
            int pw = br.ReadInt32();
            br.ReadInt32();
            int penColor = br.ReadInt32();

            br.ReadInt32();
            br.ReadInt32();

            // Masking with 0xF keeps only the base line style, dropping end cap, join and type
            // bits.
            return GetDefPen( penColor, ToPdfLength(pw), penStyle & 0xF);
        }

        Pen GetDefPen(int penColor, float width, int penStyle)
        {
            // Style 5 is the GDI null pen and gives a transparent pen.
            Color ec = penStyle == 5 ?
                Color.Transparent : ColorTranslator.FromWin32(penColor);

            Pen np = new Pen(ec, width);

            // Styles 1 to 4 map to the GDI dash, dot, dash-dot and dash-dot-dot styles; any other
            // style stays solid.
            switch (penStyle)
            {
                case 1:
                    np.DashStyle = DashStyle.Dash;
                    break;
                case 2:
                    np.DashStyle = DashStyle.Dot; // ïóíêòèð
                    break;
                case 3:
                    np.DashStyle = DashStyle.DashDot; // òèðå-ïóíêò
                    break;
                case 4:
                    np.DashStyle = DashStyle.DashDotDot; // òèðå äâîéíîãî ïóíêòèðà
                    break;
            }
            return np;
        }

        private PdfFont ToFont(System.IO.BinaryReader br)
        {
            return new PdfFont(this, br);
        }

        float[] ReadTransform(System.IO.BinaryReader br)
        {
            // Six floats in GDI XFORM order, the two scale-rotation rows followed by the x and y
            // offsets, as ToPdfPoint expects them.
            float[] transf = new float[6];
            for (int _i=0;_i < transf.Length;_i++) transf[_i] = br.ReadSingle();
            return transf;
        }

        private object GetStockObject(int index)
        {
            // Built on first use and shared by all instances. Indexes 0 to 8 and 18 to 19 hold
            // brushes or pens, 10 to 17 hold the default control font, and index 9 has no entry
            // and yields null.
            if (_penTable == null)
            {
                _penTable = new Hashtable();
                _penTable.Add(0, Brushes.White);
                _penTable.Add(1, Brushes.LightGray);
                _penTable.Add(2, Brushes.Gray);
                _penTable.Add(3, Brushes.DarkGray);
                _penTable.Add(4, Brushes.Black);
                _penTable.Add(5, Brushes.Transparent);
                _penTable.Add(6, Pens.White);
                _penTable.Add(7, Pens.Black);
                _penTable.Add(8, Pens.Transparent);
                _penTable.Add(10, Control.DefaultFont);
                _penTable.Add(11, Control.DefaultFont);
                _penTable.Add(12, Control.DefaultFont);
                _penTable.Add(13, Control.DefaultFont);
                _penTable.Add(14, Control.DefaultFont);
                _penTable.Add(15, Control.DefaultFont);
                _penTable.Add(16, Control.DefaultFont);
                _penTable.Add(17, Control.DefaultFont);
                _penTable.Add(18, Brushes.White);
                _penTable.Add(19, Pens.White);
            }

            // The high bit marks a stock index and is masked off before lookup; an index without
            // it yields null.
            if ((index & 0x80000000L) != 0)
            {
                index &= int.MaxValue;
                return _penTable[index];
            }
            return null;
        }

        private void DoDcStateRecord(EmfPlusRecordType recordType, System.IO.BinaryReader br)
        {
            IntPtr h = _mfhWnd;

            switch (recordType)
            {
                case EmfPlusRecordType.EmfSaveDC:
                    // The current text state is pushed into the DC before SaveDC so that it is
                    // saved with the DC. RestoreDC then reads it back.
                    ctSetTextAlign(h, _textAlign);
                    ctSetTextColor(h, ColorTranslator.ToWin32(_txtColorBrush.Color));
                    ctSetBkColor(h, ColorTranslator.ToWin32(_txtBkColorBrush.Color));
                    ctSaveDC(h);
                    break;

                case EmfPlusRecordType.EmfRestoreDC:
                    // The record's index is passed straight to RestoreDC. After restoring, the
                    // clip rectangle and the manual world transform are cleared.
                    ctRestoreDC(h, br.ReadInt32());
                    _textAlign = ctGetTextAlign(h);
                    _txtColorBrush = new SolidBrush(ColorTranslator.FromWin32(ctGetTextColor(h)));
                    _txtBkColorBrush = new SolidBrush(ColorTranslator.FromWin32(ctGetBkColor(h)));

                    _clientRect = RectangleF.Empty;
                    _transform = null;
                    break;
            }
        }

        private void DoTransformRecord(EmfPlusRecordType recordType, System.IO.BinaryReader br)
        {
            IntPtr h = _mfhWnd;
            float[] xform = ReadTransform(br);

            switch (recordType)
            {
                case EmfPlusRecordType.EmfSetWorldTransform:
                    // The transform is first replayed on the DC. For ModifyWorldTransform, the
                    // mode follows the six matrix floats in the record.
                    ctSetWorldTransform(h, xform);
                    break;

                case EmfPlusRecordType.EmfModifyWorldTransform:
                    ctModifyWorldTransform(h, xform, br.ReadInt32());
                    break;
            }

            // Outside advanced mode GDI does not apply world transforms, so the matrix read from
            // the record is kept and applied by hand in ToPdfPoint.
            if (ctGetGraphicsMode(_mfhWnd) != GM_ADVANCED)
                _transform = xform;
        }

        private void DoExtentRecord(EmfPlusRecordType recordType, System.IO.BinaryReader br)
        {
            IntPtr h = _mfhWnd;

            switch (recordType)
            {
                case EmfPlusRecordType.EmfScaleViewportExtEx:
                case EmfPlusRecordType.EmfScaleWindowExtEx:
                    // The fields are the x numerator, x denominator, y numerator and y
                    // denominator, passed to the GDI scaling calls in that order.
                    int x0 = br.ReadInt32();
                    int x1 = br.ReadInt32();
                    int y0 = br.ReadInt32();
                    int y1 = br.ReadInt32();
                    if (recordType == EmfPlusRecordType.EmfScaleViewportExtEx)
                    {
                        ctScaleViewportExtEx(h, x0, x1, y0, y1, IntPtr.Zero);
                        return;
                    }
                    ctScaleWindowExtEx(h, x0, x1, y0, y1, IntPtr.Zero);
                    return;

                case EmfPlusRecordType.EmfSetWindowExtEx:
                case EmfPlusRecordType.EmfSetViewportExtEx:
                    int cx = br.ReadInt32();
                    int cy = br.ReadInt32();
                    if (recordType == EmfPlusRecordType.EmfSetViewportExtEx)
                    {
                        ctSetViewportExtEx(h, cx, cy, IntPtr.Zero);
                        return;
                    }
                    ctSetWindowExtEx(h, cx, cy, IntPtr.Zero);
                    return;

                case EmfPlusRecordType.EmfSetWindowOrgEx:
                case EmfPlusRecordType.EmfSetViewportOrgEx:
                    int ox = br.ReadInt32();
                    int oy = br.ReadInt32();
                    if (recordType == EmfPlusRecordType.EmfSetViewportOrgEx)
                    {
                        ctSetViewportOrgEx(h, ox, oy, IntPtr.Zero);
                        return;
                    }
                    ctSetWindowOrgEx(h, ox, oy, IntPtr.Zero);
                    return;
            }
        }

        private void DoMapModeRecord(System.IO.BinaryReader br)
        {
            // The map mode changes how LPtoDP converts every later coordinate.
            ctSetMapMode(_mfhWnd, br.ReadInt32());
        }

        internal PointF ToPdfPoint(PointF pt)
        {
            // The point is truncated to whole logical units before LPtoDP, so fractions below one
            // logical unit are lost.
            Point ptJoin = Point.Truncate(pt);
            ctLPtoDP(_mfhWnd, ref ptJoin, 1);

            PointF rvPoint = new PointF(ptJoin.X, ptJoin.Y);

            // The manual transform maps x' = x·m11 + y·m21 + dx and y' = x·m12 + y·m22 + dy.
            if (_transform != null)
            {
                float x = rvPoint.X;
                float y = rvPoint.Y;
                rvPoint.X = x * _transform[0] + y * _transform[2] + _transform[4];
                rvPoint.Y = x * _transform[1] + y * _transform[3] + _transform[5];
            }

            // Device units become points by scaling with 72 over _transf. With a _transf of 96, 96
            // device units become 72 points.
            rvPoint.X = rvPoint.X * 72 / _transf.X;
            rvPoint.Y = rvPoint.Y * 72 / _transf.Y;
            return rvPoint;
        }

        internal SizeF ToPdfSize(SizeF rRectc)
        {
            // The size is the distance between the mapped origin and the mapped corner. Absolute
            // values keep it positive when the mapping flips an axis.
            PointF szPnt = ToPdfPoint(PointF.Empty);

            PointF rvPoint = ToPdfPoint(new PointF(rRectc.Width, rRectc.Height));
            return new SizeF(Math.Abs(rvPoint.X - szPnt.X), Math.Abs(rvPoint.Y - szPnt.Y));
        }

        internal float ToPdfLength(float ep)
        {
            // Only the converted height is returned, so with unequal axis scaling a length follows
            // the y scale.
            SizeF size = ToPdfSize(new SizeF(ep, ep));

            return size.Height;
        }

        internal RectangleF ToPdfRectangle(RectangleF rRect)
        {
            // The location is fully mapped, while the size only uses the mapping's scale.
            rRect.Location = ToPdfPoint(rRect.Location);
            rRect.Size = ToPdfSize(rRect.Size);
            return rRect;
        }

        /// <summary>
        /// Font built from a LOGFONT in a font creation record, sized in points, together with its
        /// rotation in degrees.
        /// </summary>
        private class PdfFont : IDisposable
        {
            private Font _gdiFont;
            private float _rotation;

            internal PdfFont(EmfPlusRenderer pdf, System.IO.BinaryReader br)
            {
                FontNative.LogFontData lf = new FontNative.LogFontData();
                lf.lfHeight = br.ReadInt32();
                lf.lfWidth = br.ReadInt32();
                lf.lfEscapement = br.ReadInt32();
                lf.lfOrientation = br.ReadInt32();
                lf.lfWeight = br.ReadInt32();
                lf.lfItalic = br.ReadByte();
                lf.lfUnderline = br.ReadByte();
                lf.lfStrikeOut = br.ReadByte();
                lf.lfCharSet = br.ReadByte();
                lf.lfOutPrecision = br.ReadByte();
                lf.lfClipPrecision = br.ReadByte();
                lf.lfQuality = br.ReadByte();
                lf.lfPitchAndFamily = br.ReadByte();
                // The face name is 64 bytes, 32 UTF-16 characters, decoded in full.
                byte[] faceName = br.ReadBytes(64);
                lf.lfFaceName = Encoding.Unicode.GetString(faceName, 0, faceName.Length);

                try
                {
                    // GDI resolves the LOGFONT against the metafile DC first, and its size is
                    // converted to points.
                    using (Font gdiFont = Font.FromLogFont(lf, pdf._mfhWnd))
                    {
                        float size = pdf.ToPdfLength(gdiFont.Size);
                        _gdiFont = new Font(lf.lfFaceName, size, gdiFont.Style, gdiFont.Unit, gdiFont.GdiCharSet, gdiFont.GdiVerticalFont);
                    }
                }
                catch
                {
                    // If GDI cannot create the font, the size comes from the absolute LOGFONT
                    // height, at least 0.5. The style is then built from weight, italic, underline
                    // and strikeout.
                    float size = pdf.ToPdfLength(Math.Abs(lf.lfHeight));
                    if (size <= 0.5f)
                        size = 0.5f;

                    FontStyle style = FontStyle.Regular;
                    if (lf.lfWeight >= FW_BOLD)
                        style |= FontStyle.Bold;
                    if (lf.lfItalic != 0)
                        style |= FontStyle.Italic;
                    if (lf.lfUnderline != 0)
                        style |= FontStyle.Underline;
                    if (lf.lfStrikeOut != 0)
                        style |= FontStyle.Strikeout;

                    _gdiFont = new Font(lf.lfFaceName, size, style);
                }

                if (lf.lfEscapement != 0)
                {
                    // When a point 100 units down maps above the origin, the y-axis points up and
                    // the escapement sign is flipped.
                    PointF pt0 = pdf.ToPdfPoint(PointF.Empty);
                    if (pdf.ToPdfPoint(new PointF(0f, 100f)).Y < pt0.Y)
                        lf.lfEscapement = -lf.lfEscapement;
                }
                // The escapement is in tenths of a degree, and integer division drops the
                // remainder, so 450 and 455 both give 45.
                _rotation = lf.lfEscapement / 10;
            }

            void IDisposable.Dispose()
            {
                _gdiFont.Dispose();
                _gdiFont = null;
            }

            /// <summary>
            /// A PdfFont can be used wherever a Font is expected; the wrapped GDI font is returned.
            /// </summary>
            public static implicit operator Font(PdfFont font)
            {
                return font._gdiFont;
            }

            internal Font Font
            {
                get
                {
                    return _gdiFont;
                }
            }

            internal float Rotation
            {
                get
                {
                    return _rotation;
                }
            }
        }

        /// <summary>
        /// Writes a PDF clip for the current clip rectangle on construction and the matching Q on
        /// disposal. It must be used in a using block so that each q gets its Q.
        /// </summary>
        internal class ClipScope : IDisposable
        {
            private C1PdfDocument _doc;

            internal ClipScope(EmfPlusRenderer owner)
            {
                _doc = null;
                // With no clip rectangle nothing is written and Dispose writes nothing.
                if (owner._clientRect == RectangleF.Empty)
                    return;

                C1PdfDocument doc = owner._doc;
                RectangleF rc = doc.ConvertRect(owner._clientRect);
                // A rectangle with any coordinate or size beyond 14400 in magnitude is not
                // applied, and drawing proceeds unclipped.
                if (Math.Abs(rc.Left) > 14400f || Math.Abs(rc.Top) > 14400f || Math.Abs(rc.Width) > 14400f || Math.Abs(rc.Height) > 14400f)
                    return;

                doc.Write("q {0} {1} {2} {3} re W n\r\n", doc.FormatNumber(rc.X), doc.FormatNumber(rc.Y), doc.FormatNumber(rc.Width), doc.FormatNumber(rc.Height));
                // The document is kept only once q has been written, so Dispose writes Q only in
                // that case and at most once.
                _doc = doc;
            }

            void IDisposable.Dispose()
            {
                if (_doc != null)
                {
                    _doc.Write("Q\r\n");
                    _doc = null;
                }
            }
        }
    }
}
