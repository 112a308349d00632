// Stand-in for the serialization helpers of the control maker's shared library, which can't be
// had: reading a saved entry as a given type.
using System;
using System.Globalization;
using System.Runtime.Serialization;

namespace Infragistics.Shared.Serialization
{
	public static class Utils
	{
		/// <summary>
		/// Returns the entry's value as the given type, converted where it can be, else defaultValue.
		/// </summary>
		public static object DeserializeProperty( SerializationEntry entry, Type type, object defaultValue )
		{
			object value = entry.Value;

			if ( null == value )
				return type.IsValueType ? defaultValue : null;

			if ( type.IsInstanceOfType( value ) )
				return value;

			try
			{
				if ( type.IsEnum )
					return Enum.Parse( type, value.ToString() );

				return Convert.ChangeType( value, type, CultureInfo.InvariantCulture );
			}
			catch ( Exception )
			{
				return defaultValue;
			}
		}

		public static object DeserializeObjectProperty( SerializationEntry entry )
		{
			return entry.Value;
		}
	}
}
