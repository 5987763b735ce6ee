/*
 * Interfaces for the Immod component, its host, and a separate IImmodNV. IImmod covers interactive
 * image work: opening with a camera-raw flag, clipboard and undo, zoom, rotation and flips,
 * adjustment dialogs, metadata and saving. Its host is told about state changes and new zoom
 * values. IImmodNV offers load, adjust, resize and save calls with no host or dialogs, and reports
 * failures through GetLastError.
 */
using System;
using System.Runtime.InteropServices;
using BranoMex.Hydra;
using BranoMex.Hydra.CrossPlatform;

namespace fvp3.Hydra
{
    [Guid("2CD295F5-B831-4323-98BB-F890ECD3DCEE")]
    public interface IImmod : IHYCrossPlatformInterface
    {
        void SetHost([MarshalAs(UnmanagedType.Interface)] IImmodHost immodHost);
        void SetLocale(int code);
        void SetViewOptions(bool fitMode);
        bool Undo();
        bool Redo();
        bool Cut();
        bool Copy();
        bool Paste();
        bool SelectAll();
        bool Crop();
        /// <summary>
        /// Each Can* query pairs by name with an action above, e.g. CanCrop with Crop.
        /// </summary>
        bool CanUndo();
        bool CanRedo();
        bool CanCut();
        bool CanCopy();
        bool CanPaste();
        bool CanCrop();
        bool OpenFile(string filePath, bool IsCameraRaw);
        bool Print();
        bool Modified();
        bool Save(string filePath);
        /// <summary>
        /// The chosen path is not returned here; it comes from GetSaveAsDialogPath.
        /// </summary>
        int ShowSaveAsDialog(string saveDialogFilter, string saveFileName);
        string GetSaveAsDialogPath();
        bool CloseDialogs();
        void SetInitialZoomMode();
        double GetZoom();
        int GetImageCount();
        int GetImageWidth();
        int GetImageHeight();
        /// <summary>
        /// Each metadata kind comes back as a string array.
        /// </summary>
        string[] GetExifMetadata();
        string[] GetIptcMetadata();
        string[] GetDicomMetadata();
        string[] GetXmpMetadata();
        int GetDpi();
        /// <summary>
        /// Horizontal and vertical resolution are available separately, alongside the single GetDpi
        /// value.
        /// </summary>
        int GetDpiX();
        int GetDpiY();
        string GetColorSpace();
        void ZoomFit();
        void Zoom(double zoomFactor);
        bool Rotate(double degrees);
        void FlipHorizontal();
        void FlipVertical();
        void ShowResizeDialog();
        void ShowBrightnessContrastDialog();
        void ShowColorAdjustDialog();
        void ShowGammaCorrectionDialog();
        void ShowSharpenDialog();
        void ShowEffectsDialog();
        void ConvertToGrayscale();
        void RemoveRedEye();
        void ApplyQuickEffect(int effectType);
        void SetSelectTool(int toolType);
        void SetMouseWheelMode(int wheelMode);
        void SetMaxMetafileDimension(int maxDimPx);
        /// <summary>
        /// Checks for a PDF encapsulated in a DICOM file and saves it to a given path.
        /// </summary>
        bool IsDicomEncapsulatedPdf();
        bool SaveDicomEncapsulatedPdf(string savePath);
    }

    [Guid("1FEFB595-8D42-45B7-8FBC-B44364BD877F")]
    public interface IImmodHost : IHYCrossPlatformInterface
    {
        void OnStateUpdated(string msg);

        void OnZoomChanged(double newZoom);
    }

    [Guid("1BFEE724-F57C-455F-995D-189793D8C5A1")]
    public interface IImmodNV : IHYCrossPlatformInterface
    {
        bool LoadFile(string filePath, bool isCameraRaw);
        int GetImageCount();
        /// <summary>
        /// Selects one image of a multi-image file; the image count comes from GetImageCount.
        /// </summary>
        bool LoadImageIndex(int index);
        void GammaCorrect(double val);
        int GetImageWidth();
        int GetImageHeight();
        bool Rotate(double degrees);
        bool Resize(int width, int height);
        /// <summary>
        /// Three save routes: JPEG with a quality value, TIFF with optional LZW compression, or
        /// SaveImage.
        /// </summary>
        bool SaveJpeg(string outputPath, int jpegQuality);
        bool SaveTiff(string outputPath, bool lzwCompression);
        bool SaveImage(string outputPath);
        string GetLastError();
        bool FreeResources();
        bool IsDicomEncapsulatedPdf();
    }
}
