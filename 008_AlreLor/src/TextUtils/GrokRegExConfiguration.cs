/*
 * Stores a regex pattern together with boolean flags that mirror the RegexOptions values, so
 * editors and XML serialization can handle them one by one. GetRegExOptions and SetRegExOptions
 * convert between the flags and the enum. The MakeRegex overloads build the Regex, and when
 * UseGrokAliases is set they first expand placeholders through the shared
 * GrokAliasesCollection.Current, which loads the pattern files on first access.
 */
using System;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Xml.Serialization;


namespace AlreLor.TextUtils {
	/// <summary>
	/// Serializable class (in fact, not struct, which cannot be serialized), which actually embeds a regex pattern
	/// or a few options useful for a UI class to edit a regexp. (For example, an Open File Dialog Filter
	/// is a similar concept and could be reproduced in the same way)
	/// </summary>
	[Editor("AlreLor.WinForms.RegExBuilder.PropertyGridEditor_RegularExpressionConfigurationBuilder, AlreLor.RegExBuilder", typeof(System.Drawing.Design.UITypeEditor))]
	public class GrokRegExConfiguration {

		/// <summary>
		/// With the defaults this yields IgnoreCase, IgnorePatternWhitespace, ExplicitCapture,
		/// Multiline, Singleline and CultureInvariant.
		/// </summary>
		public RegexOptions GetRegExOptions() {
			RegexOptions Options = RegexOptions.None;
			if (IgnoreCase) Options |= RegexOptions.IgnoreCase;
			if (ECMAScript) Options |= RegexOptions.ECMAScript;
			if (ExplicitCapture) Options |= RegexOptions.ExplicitCapture;
			if (IgnorePatternWhitespace) Options |= RegexOptions.IgnorePatternWhitespace;
			if (Multiline) Options |= RegexOptions.Multiline;
			if (Singleline) Options |= RegexOptions.Singleline;
			if (RightToLeft) Options |= RegexOptions.RightToLeft;
			if (CultureInvariant) Options |= RegexOptions.CultureInvariant;
			return Options;
		}
		/// <summary>
		/// Only the eight mapped flags are kept. Compiled and any other bits are dropped, so a
		/// later GetRegExOptions won't return them.
		/// </summary>
		public void SetRegExOptions(RegexOptions TheOptions) {
			IgnoreCase = (TheOptions & RegexOptions.IgnoreCase) != 0;
			ECMAScript = (TheOptions & RegexOptions.ECMAScript) != 0;
			ExplicitCapture = (TheOptions & RegexOptions.ExplicitCapture) != 0;
			IgnorePatternWhitespace = (TheOptions & RegexOptions.IgnorePatternWhitespace) != 0;
			Multiline = (TheOptions & RegexOptions.Multiline) != 0;
			Singleline = (TheOptions & RegexOptions.Singleline) != 0;
			RightToLeft = (TheOptions & RegexOptions.RightToLeft) != 0;
			CultureInvariant = (TheOptions & RegexOptions.CultureInvariant) != 0;
		}

		/// <summary>
		/// This overwrites the stored RegExPattern as a side effect before building.
		/// </summary>
		public Regex MakeRegex(string pattern, bool Compiled = true) {
			RegExPattern = pattern;
			return MakeRegex(Compiled);
		}
		/// <summary>
		/// Compiled is added on top of the stored flags. It is not kept in this object.
		/// </summary>
		public Regex MakeRegex(bool Compiled = true) {
			RegexOptions Options = GetRegExOptions();
			if (Compiled) Options |= RegexOptions.Compiled;
			Regex theRegEx;
			if (UseGrokAliases) theRegEx = GrokAliasesCollection.Current.GetRegex(RegExPattern, Options);
			else theRegEx = new Regex(RegExPattern, Options);
			return theRegEx;
		}
		/// <summary>
		/// The given options replace the stored flags entirely, and Compiled is not added unless it
		/// is included.
		/// </summary>
		public Regex MakeRegex(RegexOptions options) {
			Regex theRegEx;
			if (UseGrokAliases) theRegEx = GrokAliasesCollection.Current.GetRegex(RegExPattern, options);
			else theRegEx = new Regex(RegExPattern, options);
			return theRegEx;
		}

		/// <summary>
		/// Shows the pattern itself wherever this object is displayed as text.
		/// </summary>
		public override string ToString() {
			return RegExPattern;
		}

		#region Parameters Mapped to RegExOptions
		[Editor("AlreLor.WinForms.RegExBuilder.PropertyGridEditor_RegularExpressionStringBuilder, AlreLor.RegExBuilder", typeof(System.Drawing.Design.UITypeEditor))]
		[DefaultValue("")] public string RegExPattern { get; set; } = "";

		/// <summary>
		/// Exactly eight of these flags map to RegexOptions. UseGrokAliases only selects the alias
		/// expansion path.
		/// </summary>
		[DefaultValue(true)] public bool IgnoreCase { get; set; } = true;
		[DefaultValue(true)] public bool IgnorePatternWhitespace { get; set; } = true;
		[DefaultValue(true)] public bool ExplicitCapture { get; set; } = true;
		[DefaultValue(true)] public bool Multiline { get; set; } = true;
		[DefaultValue(true)] public bool Singleline { get; set; } = true;
		[DefaultValue(false)] public bool RightToLeft { get; set; } = false;
		[DefaultValue(true)] public bool CultureInvariant { get; set; } = true;
		/// <summary>
		/// .NET accepts ECMAScript only together with IgnoreCase, Multiline and Compiled. Turning
		/// it on while the other default flags stay true makes the Regex constructor reject the
		/// options.
		/// </summary>
		[DefaultValue(false)] public bool ECMAScript { get; set; } = false;
		/// <summary>
		/// When true, building a regex uses the shared alias collection and triggers its loading on
		/// first use.
		/// </summary>
		[DefaultValue(true)] public bool UseGrokAliases { get; set; } = true;
		#endregion
	}
}
