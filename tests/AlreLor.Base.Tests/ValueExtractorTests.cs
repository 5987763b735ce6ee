using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using AlreLor.InputOutput.ValueExtractors;
using Xunit;

namespace AlreLor.Base.Tests
{
    public class ValueExtractorTests
    {
        private static DelimitedFieldsValueExtractor Delimited(string header, string delimiter = ",")
        {
            var ve = new DelimitedFieldsValueExtractor(new DelimitedFieldsValueExtractor.Options { DelimiterCharacter = delimiter }, header, "en-US");
            ve.Init();
            return ve;
        }

        [Fact]
        public void Delimited_ExtractsQuotedAndTypedFields()
        {
            var ve = Delimited("Name,Count__INT,When__DATETIME");
            ve.SetObject("\"Smith, J\",42,2024-01-02 03:04:05");
            Assert.Equal("Count", ve.GetFieldCaption(1));
            Assert.Equal(typeof(long), ve.GetFieldType(1));
            Assert.Equal("Smith, J", ve.GetValue(0));
            Assert.Equal(42L, ve.GetValue(1));
            Assert.Equal(new DateTime(2024, 1, 2, 3, 4, 5), ve.GetValue(2));
        }

        [Fact]
        public void Delimited_DelimiterGivenAsCSharpEscape()
        {
            var ve = Delimited("a\tb", @"\t");
            ve.SetObject("x y\tz");
            Assert.Equal("x y", ve.GetValue(0));
            Assert.Equal("z", ve.GetValue(1));
        }

        [Fact]
        public void Delimited_BadValueThrowsConvertException()
        {
            var ve = Delimited("Count__INT");
            var ex = Assert.Throws<ConvertException>(() => ve.SetObject("abc"));
            Assert.Equal("Count", ex.FieldName);
        }

        [Fact]
        public void Delimited_IgnoreConvertExceptionsGivesNull()
        {
            var ve = Delimited("Count__INT");
            ve.Fields[0].IgnoreConvertExceptions = true;
            ve.SetObject("abc");
            Assert.Null(ve.GetValue(0));
        }

        [Fact]
        public void Delimited_TypedColumnRenamedWithoutSuffixKeepsItsType()
        {
            var ve = new DelimitedFieldsValueExtractor(new DelimitedFieldsValueExtractor.Options(), "Name,Count__INT", "en-US", "(Count) as Total");
            ve.Init();
            ve.SetObject("a,42");
            Assert.Equal("Total", ve.GetFieldCaption(1));
            Assert.Equal(42L, ve.GetValue(1));
        }

        [Fact]
        public void W3C_TypesKnownFieldsAndReadsDashAsNull()
        {
            var ve = new LogW3CValueExtractor(new DelimitedFieldsValueExtractor.Options { DelimiterCharacter = "space" }, "date time s-port cs-uri-query", "en-US");
            ve.Init();
            ve.SetObject("2024-01-02 03:04:05 80 -");
            Assert.Equal(new DateTime(2024, 1, 2), ve.GetValue(0));
            Assert.Equal(new TimeSpan(3, 4, 5), ve.GetValue(1));
            Assert.Equal(80, ve.GetValue(2));
            Assert.Null(ve.GetValue(3));
        }

        [Fact]
        public void RegEx_NamedGroupsBecomeTypedFields()
        {
            var ve = new RegExValueExtractor(@"^(?<Level>\w+)\s(?<Code__INT>\d+)\s(?<Ok__BOOL>\w+)");
            ve.Init();
            ve.SetObject("ERROR 42 yes");
            Assert.Equal("Code", ve.GetFieldCaption(ve.GetFieldIndex("Code__INT")));
            Assert.Equal("ERROR", ve.GetValue(ve.GetFieldIndex("Level")));
            Assert.Equal(42L, ve.GetValue(ve.GetFieldIndex("Code__INT")));
            Assert.Equal(true, ve.GetValue(ve.GetFieldIndex("Ok__BOOL")));
        }

        [Fact]
        public void RegEx_EmptyDateGroupGivesNull()
        {
            var ve = new RegExValueExtractor(@"^(?<D__DATE>[\d-]*)\s*(?<Msg>.*)");
            ve.Init();
            ve.SetObject("no date");
            Assert.Null(ve.GetValue(ve.GetFieldIndex("D__DATE")));
        }

        [Fact]
        public void Dictionary_ReadsValuesByKey()
        {
            IValuesExtractor ve = new DictionaryExtractor(new Dictionary<string, object> { ["Name"] = "a", ["Count"] = 3 });
            ve.SetObject(new Dictionary<string, object> { ["Name"] = "b", ["Count"] = 7 });
            Assert.Equal(typeof(int), ve.GetFieldType(1));
            Assert.Equal(7, ve.GetValue(ve.GetFieldIndex("count")));
        }

        public class Sample { public string Name { get; set; } public int Count { get; set; } }

        [Fact]
        public void ObjectProperties_ReadsPublicProperties()
        {
            var ve = new ObjectPropertiesValueExtractor(typeof(Sample));
            ve.SetObject(new Sample { Name = "n", Count = 5 });
            Assert.Equal(5, ve.GetValue(ve.GetFieldIndex("COUNT")));
        }

        [Fact]
        public void Composite_JoinsExtractorsRenamesDuplicatesAndCalculates()
        {
            var ve = new CompositeValueExtractor();
            ve.ValueExtractors.Add(new DelimitedFieldsValueExtractor(new DelimitedFieldsValueExtractor.Options(), "Name,Count__INT"));
            ve.ValueExtractors.Add(new ObjectPropertiesValueExtractor(typeof(Sample)));
            ve.CalculatedFields.Add(new CalculatedField("Double", typeof(long), (x, o) => (long)x.GetValue(1) * 2));
            ve.Init();
            ve.SetObject("a,21");
            Assert.Equal(new[] { "Name", "Count", "Name1", "Count1", "Double" }, new[] { ve.GetFieldCaption(0), ve.GetFieldCaption(1), ve.GetFieldCaption(2), ve.GetFieldCaption(3), ve.GetFieldCaption(4) });
            Assert.Equal(42L, ve.GetValue(4));
        }

        [Fact]
        public void Combined_MapsMergedColumnsToActiveExtractor()
        {
            var ve = new CombinedValueExtractor
            {
                ValueExtractors = new ConcurrentDictionary<string, IValuesExtractor>(new Dictionary<string, IValuesExtractor>
                {
                    ["f1"] = Delimited("a,b"),
                    ["f2"] = Delimited("a,c"),
                    ["f3"] = Delimited("d,e,c"),
                })
            };
            ve.Init();
            Assert.True(ve.SetActiveValueExtractor("f2"));
            ve.SetObject("1,2");
            Assert.Equal("2", ve.GetValue(ve.GetFieldIndex("c")));
            Assert.Null(ve.GetValue(ve.GetFieldIndex("b")));
            Assert.False(ve.SetActiveValueExtractor("missing"));
        }
    }
}
