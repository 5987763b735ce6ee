using System;
using System.Collections.Generic;

namespace AlreLor.DataClasses.TinyJson
{
	/// <summary>
	/// Thrown when a parse error occurs.
	/// </summary>
	public class TinyJsonException : Exception
	{
		public TinyJsonException(string message)
			: base(message)
		{
		}
	}

	/// <summary>
	/// Contains methods to register resolvers and serializers for user defined types.
	/// </summary>
	public class KnownTypeSerializer
	{
		/// <summary>
		/// Shared instance: a Register call on it changes behavior for every user of Default.
		/// Dictionary allows no writes alongside reads, so registrations should finish before
		/// concurrent use.
		/// </summary>
		public static KnownTypeSerializer Default = new KnownTypeSerializer();

		readonly Dictionary<Type, System.Func<object, string>> serializers = new Dictionary<Type, Func<object, string>>();
		readonly Dictionary<Type, System.Func<string, object>> deserializers = new Dictionary<Type, Func<string, object>>();

        public KnownTypeSerializer()
        {
            // "o" writes the ISO 8601 round-trip form with seven fractional digits, which
            // DateTime.Parse accepts.
            serializers.Add(typeof(DateTime), x => ((DateTime)x).ToString("o"));
            deserializers.Add(typeof(DateTime), x => DateTime.Parse(x));

            serializers.Add(typeof(DateTimeOffset), x => ((DateTimeOffset)x).ToString("o"));
            deserializers.Add(typeof(DateTimeOffset), x => DateTimeOffset.Parse(x));


            serializers.Add(typeof(Uri), x => ((Uri)x).ToString());
            deserializers.Add(typeof(Uri), x => new Uri(x));

            // ToString gives the hyphenated 32-hex-digit form, which the Guid string constructor
            // reads back.
            serializers.Add(typeof(Guid), x => ((Guid)x).ToString());
            deserializers.Add(typeof(Guid), x => new Guid(x));
        }

		/// <summary>
		/// Checks whether a value type has been registered.
		/// </summary>
		/// <param name="type">The type to check for.</param>
		/// <returns>A boolean indicating if the value type is registered.</returns>
		public bool Contains(Type type)
		{
			// Only serializers is checked; Register always writes both maps, so they hold the same
			// keys.
			return serializers.ContainsKey(type);
		}

		/// <summary>
		/// Registers a value type with a serializer and deserializer function.
		/// </summary>
		public void Register(Type type, Func<object, string> serializer, Func<string, object> deserializer)
		{
			// The indexer overwrites an existing entry, so the built-in types can be replaced,
			// where Add would throw on a duplicate.
			serializers[type] = serializer;
			deserializers[type] = deserializer;
		}

		/// <summary>
		/// Attempts to the serialize a value using its registered type.
		/// </summary>
		/// <param name="type">The value's type.</param>
		/// <param name="obj">The value to serialize.</param>
		/// <param name="result">The output of the value after conversion.</param>
		/// <returns>True for success, false if the value type could not be serialized.</returns>
		public bool TrySerialize(Type type, object obj, out string result)
		{
			Func<object, string> serializer;
			// The lookup needs the exact type, so typeof(Guid?) or a subclass of Uri is not found
			// and false is returned.
			if (type != null && serializers.TryGetValue(type, out serializer))
			{
				result = serializer(obj);
				return true;
			}
			result = null;
			return false;
		}

		/// <summary>
		/// Attempts to deserialize a value with the given type.
		/// </summary>
		/// <param name="type">The type of the value to parse.</param>
		/// <param name="json">The json string to deserialize.</param>
		/// <param name="result">The output deserialized value.</param>
		/// <returns>True on success, false if the type could not be deserialized.</returns>
		public bool TryDeserialize(Type type, string json, out object result)
		{
			Func<string, object> deserializer;
			if (type != null && deserializers.TryGetValue(type, out deserializer))
			{
				// Format errors thrown by the deserializer propagate; false only means that no
				// deserializer is registered.
				result = deserializer(json);
				return true;
			}
			result = null;
			return false;
		}
	}
    }
