// Stand-in for Aspose.Slides (presentation reading and PDF export). Only the members fvp3 calls;
// no presentation engine: loading keeps the path only and saving throws NotSupportedException.
using System;
using System.Collections.Generic;

namespace Aspose.Slides
{
    public class License
    {
        public void SetLicense(string path) { }
    }

    public class DocumentProperties
    {
        public string Title, Author, Subject, Company, Manager, Category, Comments, Keywords, PresentationFormat, LastSavedBy;
        public int RevisionNumber;
        public bool SharedDoc;
        public DateTime CreatedTime, LastSavedTime, LastPrinted;
        public TimeSpan TotalEditingTime;
    }

    public class Presentation : IDisposable
    {
        public List<object> Slides { get; } = new List<object>();
        public DocumentProperties DocumentProperties { get; } = new DocumentProperties();

        public Presentation(string path) { }
        public void Save(string path, Export.SaveFormat format) { throw new NotSupportedException("No presentation engine in this build"); }
        public void Save(string path, int[] slides, Export.SaveFormat format) { throw new NotSupportedException("No presentation engine in this build"); }
        public void Dispose() { }
    }
}

namespace Aspose.Slides.Export
{
    public enum SaveFormat { Pdf }
}
