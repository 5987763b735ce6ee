// Stand-in for Aspose.Diagram (Visio diagram reading and rendering). Only the members fvp3 calls;
// no diagram engine: loading keeps the path only and saving throws NotSupportedException.
using System;
using System.Collections.Generic;

namespace Aspose.Diagram
{
    public enum LoadFileFormat { Vsdx, Vsd }
    public enum SaveFileFormat { PDF, PNG }

    public class License
    {
        /// <summary>
        /// Any path is accepted and nothing is loaded, whereas Aspose reads and applies the licence
        /// file.
        /// </summary>
        public void SetLicense(string path) { }
    }

    public class DocumentProps
    {
        public string Title, Creator, Subject, Desc, Company, Manager, Category, Keywords, BuildNumberCreated, BuildNumberEdited, Template, Language;
        public DateTime TimeCreated, TimeEdited, TimeSaved, TimePrinted;
    }

    public class DoubleValue { public double Value { get; set; } }

    public class XForm { public DoubleValue Width { get; } = new DoubleValue(); public DoubleValue Height { get; } = new DoubleValue(); }

    public class Foreign { public DoubleValue ImgWidth { get; } = new DoubleValue(); public DoubleValue ImgHeight { get; } = new DoubleValue(); }

    public class Shape
    {
        public XForm XForm { get; } = new XForm();
        public Foreign Foreign { get; } = new Foreign();
        public void SetWidth(double w) { XForm.Width.Value = w; }
        public void SetHeight(double h) { XForm.Height.Value = h; }
        /// <summary>
        /// The position is not stored here, while Aspose moves the shape.
        /// </summary>
        public void MoveTo(double x, double y) { }
    }

    public class ShapeCollection
    {
        private readonly Dictionary<long, Shape> shapes = new Dictionary<long, Shape>();
        public Shape GetShape(long id) { return shapes.TryGetValue(id, out var s) ? s : null; }
        internal long Add(Shape s) { shapes[shapes.Count + 1] = s; return shapes.Count; }
    }

    public class PageProps { public DoubleValue PageWidth { get; } = new DoubleValue(); public DoubleValue PageHeight { get; } = new DoubleValue(); }

    public class PageSheet { public PageProps PageProps { get; } = new PageProps(); }

    public class Page
    {
        public Page BackPage { get; set; }
        public ShapeCollection Shapes { get; } = new ShapeCollection();
        public PageSheet PageSheet { get; } = new PageSheet();
    }

    public class Master { public string Name { get; set; } }

    public class Diagram
    {
        public List<Page> Pages { get; } = new List<Page>();
        public List<Master> Masters { get; } = new List<Master>();
        public DocumentProps DocumentProps { get; } = new DocumentProps();

        public Diagram() { Pages.Add(new Page()); }
        /// <summary>
        /// Nothing is read from the file. Unlike the parameterless constructor, this adds no page,
        /// so Pages is empty where Aspose would hold the file's pages.
        /// </summary>
        public Diagram(string path) { }
        public Diagram(string path, LoadFileFormat format) { }

        public void AddMaster(Diagram source, string name) { Masters.Add(new Master { Name = name }); }
        public long AddShape(double x, double y, string masterName, int pageIndex) { return Pages[pageIndex].Shapes.Add(new Shape()); }
        public void Save(string path, SaveFileFormat format) { throw new NotSupportedException("No diagram renderer in this build"); }
        public void Save(string path, Saving.SaveOptions options) { throw new NotSupportedException("No diagram renderer in this build"); }
    }
}

namespace Aspose.Diagram.Saving
{
    public class SaveOptions
    {
        public int PageIndex { get; set; }
        public int PageCount { get; set; }
    }
    public class PdfSaveOptions : SaveOptions { }
    public class ImageSaveOptions : SaveOptions { public ImageSaveOptions(SaveFileFormat format) { } }
}
