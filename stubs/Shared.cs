// Stand-in for the control maker's shared base library, which can't be had: only the members
// that the grid calls, doing their work plainly.
using System;
using System.ComponentModel;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;

namespace Infragistics.Shared
{
	/// <summary>
	/// A sub-object with a key, a tag and a property-change notification.
	/// </summary>
	public abstract class KeyedSubObjectBase
	{
		protected object tagValue;

		public event PropertyChangedEventHandler PropertyChanged;

		public string Key { get; set; }

		public object Tag
		{
			get { return this.tagValue; }
			set { this.tagValue = value; }
		}

		protected bool ShouldSerializeTag()
		{
			return null != this.tagValue;
		}

		protected void DeserializeTag( SerializationEntry entry )
		{
			this.tagValue = entry.Value;
		}

		protected void NotifyPropChange( Enum propId )
		{
			if ( null != this.PropertyChanged )
				this.PropertyChanged( this, new PropertyChangedEventArgs( propId.ToString() ) );
		}
	}

	public abstract class DisposableObject
	{
		/// <summary>
		/// Returns a deep copy of obj made by a binary serialization round trip, resolving types
		/// through binder.
		/// </summary>
		public static object CloneSerializableObject( object obj, SerializationBinder binder )
		{
			using ( MemoryStream stream = new MemoryStream() )
			{
				BinaryFormatter formatter = new BinaryFormatter();
				formatter.Serialize( stream, obj );
				stream.Position = 0;
				formatter.Binder = binder;
				return formatter.Deserialize( stream );
			}
		}
	}
}
