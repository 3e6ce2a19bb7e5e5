// Stand-in for outside code: the serialization helpers of the base library
// (*.Shared.Serialization), written from their callers in the tree's column classes.
using System;
using System.Globalization;
using System.Runtime.Serialization;

namespace Infragistics.Shared.Serialization
{
	public static class Utils
	{
		// An enum is stored by its name (Mono's SOAP formatter reads some enum values back
		// wrongly, e.g. Keys.Control as None); other values as they are.
		public static void SerializeProperty( SerializationInfo info, string name, object value )
		{
			info.AddValue( name, value is Enum ? value.ToString() : value );
		}

		// Returns the entry's value as the asked type: an enum from its stored form (its name,
		// or the enum or its number), other values converted when they are not of that type yet.
		public static object DeserializeProperty( SerializationEntry entry, Type type, object defaultValue )
		{
			return ConvertValue( entry.Value, type, defaultValue );
		}

		// The SOAP formatter hands the primitive values of an ISerializable object back as text.
		internal static object ConvertValue( object value, Type type, object defaultValue )
		{
			if ( null == value )
				return defaultValue;

			if ( type.IsInstanceOfType( value ) )
				return value;

			if ( type.IsEnum )
			{
				if ( value is string )
					return Enum.Parse( type, (string)value );

				return Enum.ToObject( type, value );
			}

			return Convert.ChangeType( value, type, CultureInfo.InvariantCulture );
		}
	}
}
