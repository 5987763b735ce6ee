// Stands in for XMIoT.Framework.Settings: the settings-form model that the host parses from an
// agent's JSON template (an array of settings, each with a "Type" naming its class) and that
// agents fill in and hand back as JSON.
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using XMIoT.Framework.Settings.Enums;

namespace XMIoT.Framework.Settings
{
    [JsonConverter(typeof(SettingsConverter))]
    public class Settings : List<Setting>
    {
        public static Settings Parse(string json)
        {
            return JsonConvert.DeserializeObject<Settings>(json);
        }

        /// <summary>Finds a setting by key, looking inside groups too; null when none has it.</summary>
        public Setting Find(string name)
        {
            foreach (var setting in this)
            {
                if (setting.Key == name) return setting;
                var inner = (setting as Group)?.Settings?.Find(name);
                if (inner != null) return inner;
            }
            return null;
        }

        public T Find<T>(string name) where T : Setting
        {
            return Find(name) as T;
        }

        public override string ToString()
        {
            return JsonConvert.SerializeObject(this);
        }
    }

    internal class SettingsConverter : JsonConverter
    {
        public override bool CanConvert(Type objectType) => objectType == typeof(Settings);

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            var settings = new Settings();
            if (reader.TokenType == JsonToken.Null) return settings;
            foreach (JObject item in JArray.Load(reader))
            {
                var type = typeof(Setting).Assembly.GetType(typeof(Setting).Namespace + "." + (string)item["Type"], true);
                settings.Add((Setting)item.ToObject(type, serializer));
            }
            return settings;
        }

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            writer.WriteStartArray();
            foreach (var setting in (Settings)value)
            {
                var item = JObject.FromObject(setting, serializer);
                item.AddFirst(new JProperty("Type", setting.GetType().Name));
                item.WriteTo(writer);
            }
            writer.WriteEndArray();
        }
    }

    public abstract class Setting
    {
        public string Key { get; set; }
        public string Caption { get; set; }
        public string HelpText { get; set; }
        public bool Visible { get; set; } = true;
        public bool Required { get; set; }

        /// <summary>Takes the stored parameter text as this setting's value.</summary>
        internal virtual void SetValue(string value) { }
    }

    public class CheckBox : Setting
    {
        public bool Value { get; set; }
        internal override void SetValue(string value) { Value = bool.TryParse(value, out var b) && b; }
    }

    public class Button : CheckBox { }

    public class TextBox : Setting
    {
        public string Value { get; set; }
        internal override void SetValue(string value) { Value = value; }
    }

    public class VariableBox : TextBox { }

    public class TokenBox : TextBox { }

    public class ScriptBox : TextBox
    {
        public List<ScriptKeyword> ScriptKeywords { get; set; } = new List<ScriptKeyword>();
    }

    public class ScriptKeyword
    {
        public string Name { get; set; }
        public string Type { get; set; }
    }

    public class DropDown : TextBox
    {
        public List<Option> Options { get; set; } = new List<Option>();
    }

    public class Option
    {
        public string DisplayMemeber { get; set; }
        public string ValueMemeber { get; set; }

        public override bool Equals(object obj)
        {
            return obj is Option o && o.DisplayMemeber == DisplayMemeber && o.ValueMemeber == ValueMemeber;
        }

        public override int GetHashCode() => (DisplayMemeber + "\0" + ValueMemeber).GetHashCode();
    }

    public class TypedOption : Option
    {
        public Types Type { get; set; }
    }

    /// <summary>A filter-expression editor; its value is the expression text.</summary>
    public class Filter : TextBox
    {
        public List<TypedOption> Fields { get; set; } = new List<TypedOption>();
    }

    public class Title : Setting
    {
        public TitleStyle TitleStyle { get; set; }
    }

    public class Group : Setting
    {
        public Settings Settings { get; set; } = new Settings();
    }

    public class FileUpload : Setting
    {
        public File Value { get; set; }
        internal override void SetValue(string value) { Value = File.Parse(value); }
    }

    /// <summary>An uploaded file, stored as JSON {"Name": ..., "Content": base64}.</summary>
    public class File
    {
        public string Name { get; set; }
        public byte[] Content { get; set; }

        public static File Parse(string json)
        {
            return string.IsNullOrWhiteSpace(json) ? new File() : JsonConvert.DeserializeObject<File>(json);
        }
    }

    /// <summary>A table whose value is a JSON array of row objects.</summary>
    public class Grid : Setting
    {
        public string Value { get; set; }
        public Settings Columns { get; set; } = new Settings();
        public bool DisableInsert { get; set; }
        public bool DisableDelete { get; set; }

        [JsonIgnore]
        public IEnumerable<IDictionary<string, object>> Rows
        {
            get
            {
                if (string.IsNullOrWhiteSpace(Value)) return new List<IDictionary<string, object>>();
                return JArray.Parse(Value).Children<JObject>()
                    .Select(r => (IDictionary<string, object>)r.Properties().ToDictionary(p => p.Name, p => (p.Value as JValue)?.Value ?? (object)p.Value.ToString()))
                    .ToList();
            }
        }

        internal override void SetValue(string value) { Value = value; }
    }

    /// <summary>Puts stored parameter values into the settings that carry their keys.</summary>
    public class Populator
    {
        private readonly IDictionary<string, string> parameters;
        private readonly bool populateGridData;

        public Populator(IDictionary<string, string> parameters, bool populateGridData)
        {
            this.parameters = parameters ?? new Dictionary<string, string>();
            this.populateGridData = populateGridData;
        }

        public void Populate(Settings settings)
        {
            foreach (var setting in settings)
            {
                if (setting is Group group) Populate(group.Settings);
                else if (setting.Key != null && parameters.TryGetValue(setting.Key, out var value) && (populateGridData || !(setting is Grid)))
                    setting.SetValue(value);
            }
        }
    }
}
