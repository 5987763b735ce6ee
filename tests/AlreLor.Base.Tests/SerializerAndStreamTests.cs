using System;
using System.IO;
using System.IO.Compression;
using System.Text;
using AlreLor.InputOutput;
using AlreLor.Utilities;
using Xunit;

namespace AlreLor.Base.Tests
{
    public class SerializerAndStreamTests
    {
        public class Inner { public int X { get; set; } }
        public class Outer
        {
            public string Name { get; set; }
            public int Zero { get; set; }
            public DateTime When { get; set; }
            public Inner Child { get; set; }
        }

        [Fact]
        public void DumpObject_WritesNonDefaultPropertiesWithNestedKeys()
        {
            var o = new Outer { Name = "a;b", When = new DateTime(2024, 1, 2), Child = new Inner { X = 3 } };
            Assert.Equal("Name=a_b; When=2024-01-02; Child.X=3", GenericObjectSerializer.DumpObjectToParsableString(o));
        }

        public class Tagged
        {
            public string[] Tags { get; set; }
            public string Name { get; set; }
        }

        [Fact]
        public void DumpObject_SeparatesElementsOfLeadingArray()
        {
            var o = new Tagged { Tags = new[] { "a", "b" }, Name = "n" };
            Assert.Equal("Tags[1]=a; Tags[2]=b; Name=n", GenericObjectSerializer.DumpObjectToParsableString(o));
            o.Tags = new[] { "a;b", "c&d" };
            Assert.Equal("Tags[1]=a_b; Tags[2]=c&d; Name=n", GenericObjectSerializer.DumpObjectToParsableString(o));
            Assert.Equal("Tags[1]=a%3bb&Tags[2]=c%26d&Name=n", GenericObjectSerializer.DumpObjectAsUriString(o));
        }

        public class Node
        {
            public string Name { get; set; }
            public Node Parent { get; set; }
            public Node Child { get; set; }
        }

        [Fact]
        public void DumpObject_SkipsBackReferenceToParent()
        {
            var parent = new Node { Name = "p" };
            parent.Child = new Node { Name = "c", Parent = parent };
            Assert.Equal("Name=p; Child.Name=c", GenericObjectSerializer.DumpObjectToParsableString(parent));
        }

        [Fact]
        public void StreamFactory_ReadsGzipCompressedFile()
        {
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".log.gz");
            using (var gz = new GZipStream(File.Create(path), CompressionMode.Compress))
            {
                byte[] b = Encoding.UTF8.GetBytes("line 1\nline 2\n");
                gz.Write(b, 0, b.Length);
            }
            Assert.Equal("line 1\nline 2\n", StreamFactory.ReadAllText(path));
            File.Delete(path);
        }
    }
}
