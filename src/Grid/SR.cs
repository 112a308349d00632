using System;
using System.Reflection;
using System.Resources;

namespace Infragistics.Win.UltraWinGrid
{
	/// <summary>
	/// The grid's string resources.
	/// </summary>
	internal static class SR
	{
		private static readonly ResourceManager resources = new ResourceManager( "Infragistics.Win.UltraWinGrid.Strings", typeof( SR ).Assembly );

		internal static string GetString( string name )
		{
			return resources.GetString( name );
		}
	}
}

namespace Infragistics.Win.UltraWinGrid.Serialization
{
	/// <summary>
	/// Resolves a saved type by its name among the assemblies loaded in this application domain,
	/// so that types of any loaded assembly can be read back.
	/// </summary>
	public class Binder : System.Runtime.Serialization.SerializationBinder
	{
		public override Type BindToType( string assemblyName, string typeName )
		{
			foreach ( Assembly assembly in AppDomain.CurrentDomain.GetAssemblies() )
			{
				Type type = assembly.GetType( typeName );

				if ( null != type )
					return type;
			}

			return null;
		}
	}
}
