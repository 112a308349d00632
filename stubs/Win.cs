// Stand-in for the control maker's base WinForms library, which can't be had: the shared enums,
// appearances, value lists and editors that the grid uses. Drawing and editing cells is not part
// of these files, so the editors are plain types that the grid hands out.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace Infragistics.Win
{
	public enum DefaultableBoolean { Default, True, False }

	public enum ShowInkButton { Default }

	[Serializable]
	public abstract class AppearanceBase
	{
		public Color BackColor { get; set; }
	}

	[Serializable]
	public class Appearance : AppearanceBase
	{
	}

	/// <summary>
	/// Holds an appearance that is created on first use.
	/// </summary>
	[Serializable]
	public class AppearanceHolder
	{
		private Appearance appearance;

		public AppearanceBase Appearance
		{
			get
			{
				if ( null == this.appearance )
					this.appearance = new Appearance();

				return this.appearance;
			}
		}

		public bool HasAppearance
		{
			get { return null != this.appearance; }
		}

		public void InitializeFrom( AppearanceHolder source )
		{
			this.appearance = null == source.appearance ? null : new Appearance { BackColor = source.appearance.BackColor };
		}

		public void Reset()
		{
			this.appearance = null;
		}
	}

	public interface IValueList
	{
	}

	public interface IValueListsCollectionProvider
	{
	}

	public interface IEditType
	{
	}

	[Serializable]
	public class ValueList : IValueList
	{
		public int InternalID { get; internal set; }
	}

	/// <summary>
	/// The value lists of a layout; each list gets a unique ID when it is added.
	/// </summary>
	[Serializable]
	public class ValueListsCollection
	{
		private readonly List<ValueList> lists = new List<ValueList>();
		private int lastId;

		public void Add( ValueList valueList )
		{
			valueList.InternalID = ++this.lastId;
			this.lists.Add( valueList );
		}

		public bool Contains( ValueList valueList )
		{
			return this.lists.Contains( valueList );
		}

		public ValueList GetValueListFromID( int id )
		{
			return this.lists.Find( valueList => valueList.InternalID == id );
		}
	}

	public abstract class EmbeddableEditorBase
	{
	}

	public class EditorWithText : EmbeddableEditorBase
	{
	}

	public class EditorWithMask : EditorWithText
	{
	}

	public class EditorWithCombo : EmbeddableEditorBase
	{
	}

	public class CheckEditor : EmbeddableEditorBase
	{
	}

	public class DateTimeEditor : EmbeddableEditorBase
	{
	}

	public class ColorPickerEditor : EmbeddableEditorBase
	{
	}

	public class EmbeddableImageRenderer : EmbeddableEditorBase
	{
	}
}
