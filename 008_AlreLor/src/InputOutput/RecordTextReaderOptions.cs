/*
 * Holds the settings that describe how text is split into records: the line separator, whether a
 * record is one line, several lines or the whole file, the header and footer matchers, an optional
 * regex transformation with its replacement string, and extra filters. The setter of LineSeparator
 * derives a character array that the rest of the assembly reads through LineSeparatorChars.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using AlreLor.TextUtils;
using AlreLor.Utilities;

namespace AlreLor.InputOutput {
	/// <summary>
	/// The converter type is given by its assembly-qualified name, so it is resolved at run time
	/// and this assembly needs no compile-time reference to the WinForms one.
	/// </summary>
	[TypeConverter("AlreLor.WinForms.PropertyGrid.PropertyHelper_CommandLineParamsTypeExpander, AlreLor.WinForms")]
	public class RecordTextReaderOptions {


		/// <summary>
		/// Character sequence used to join record lines. By default, lines are joined using carriage 
		/// return and line feed ('\r\n').
		/// </summary>
		[DefaultValue("")]
		[Description("Character sequence used to join record lines. By default, lines are joined using carriage return and line feed ('\\r\\n').")]
		public string LineSeparator {
			get {
				return _LineSeparator;
			}
			// Null, empty, or the four typed characters backslash-r-backslash-n all leave
			// LineSeparatorChars null. Any other text is passed through StringFromCSharpLiteral
			// and split into characters, so escapes are typed as C# source text.
			set {
				_LineSeparator = value;
				if (string.IsNullOrEmpty(_LineSeparator) || _LineSeparator == @"\r\n") _LineSeparatorChars = null;
				else _LineSeparatorChars = StringFromCSharp.StringFromCSharpLiteral(_LineSeparator).ToCharArray();
			}
		}
		/// <summary>
		/// Null means the default separator; readers should check for null before using the array.
		/// </summary>
		internal char[] LineSeparatorChars { get { return _LineSeparatorChars; } }
		private string _LineSeparator = null;
		private char[] _LineSeparatorChars = null;
		/// <summary>
		/// The numbers are set explicitly, so changing them would change any stored numeric values.
		/// </summary>
		public enum RecordTextReaderTypeEnum {
			SingleLineRecord = 1,
			MultiLineRecord = 2,
			EntireFileIsOneRecord = 3,
		}

		[DefaultValue(RecordTextReaderTypeEnum.SingleLineRecord)]
		public RecordTextReaderTypeEnum RecordType { get; set; } = RecordTextReaderTypeEnum.SingleLineRecord;
		[TypeConverter("AlreLor.WinForms.PropertyGrid.PropertyHelper_CommandLineParamsTypeExpander, AlreLor.WinForms")]
		public StringMatchingConfiguration RecordHeader { get; set; } = new StringMatchingConfiguration();
		[DefaultValue(true)]
		public bool IncludeRecordHeaderLine { get; set; } = true;


		[TypeConverter("AlreLor.WinForms.PropertyGrid.PropertyHelper_CommandLineParamsTypeExpander, AlreLor.WinForms")]
		public StringMatchingConfiguration RecordFooter { get; set; } = new StringMatchingConfiguration();
		[DefaultValue(true)]
		public bool IncludeRecordFooterLine { get; set; } = true;


		[Editor("AlreLor.WinForms.RegExBuilder.PropertyGridEditor_RegularExpressionConfigurationBuilder, AlreLor.RegExBuilder", typeof(System.Drawing.Design.UITypeEditor))]
		[Description("If set, after the record is read, RegEx.Replace(TrasformationReplacementString) is applied "
				  + "to transform the result.")]
		public GrokRegExConfiguration TransformationRegExConfiguration {
			get { return m_TransformationRegExConfiguration; }
			set { m_TransformationRegExConfiguration = value; } } 
			/// <summary>
			/// The default is an empty pattern rather than null, so the getter returns an object
			/// even if nothing was configured.
			/// </summary>
			private GrokRegExConfiguration m_TransformationRegExConfiguration =
				new GrokRegExConfiguration() { RegExPattern = "" };

		[DefaultValue("")]
		public string TrasformationReplacementString { get; set; } = "";

		[Description("Advanced record filters (for ignoring records after transformation). Most users won't need this.")]
		public List<StringMatchingConfiguration> Filters {
			// The list is created lazily, so the getter never returns null, even after the
			// property has been set to null.
			get {
				if (_RecordFilters == null) _RecordFilters = new List<StringMatchingConfiguration>();
				return _RecordFilters;
			}
			set { _RecordFilters = value; }
		} List<StringMatchingConfiguration> _RecordFilters = null;

		/// <summary>
		/// Returns a fixed label instead of describing the settings.
		/// </summary>
		public override string ToString() {
		   return "Advanced Record Configuration";
		}
	}
}
