// Stand-in for outside code: the sub-object base classes, change notifications and shared
// strings of the base library (*.Shared), written from their callers in the tree's column classes.
using System;
using System.Globalization;
using System.Resources;
using System.Runtime.Serialization;
using Infragistics.Shared.Serialization;

namespace Infragistics.Shared
{
	public delegate void PropChangeEventHandler( PropChangeInfo propChange );

	#region PropChangeInfo

	// Describes one change: the object it happened on, the property id and the change below it
	// that caused it (null for the change where it started).
	public class PropChangeInfo
	{
		private object source;
		private object propId;
		private PropChangeInfo trigger;

		public PropChangeInfo( object source, object propId, PropChangeInfo trigger )
		{
			this.source = source;
			this.propId = propId;
			this.trigger = trigger;
		}

		public object Source { get { return this.source; } }

		public object PropId { get { return this.propId; } }

		public PropChangeInfo Trigger { get { return this.trigger; } }

		// The deepest change of the chain (callers pass null).
		public PropChangeInfo FindTrigger( object source )
		{
			PropChangeInfo info = this;

			while ( null != info.trigger )
				info = info.trigger;

			return info;
		}
	}

	#endregion PropChangeInfo

	#region SubObjectBase

	[Serializable]
	public abstract class SubObjectBase
	{
		[NonSerialized]
		private PropChangeEventHandler subObjectPropChanged;
		private object tag;
		private bool disposed;

		protected SubObjectBase()
		{
		}

		public event PropChangeEventHandler SubObjectPropChanged
		{
			add { this.subObjectPropChanged += value; }
			remove { this.subObjectPropChanged -= value; }
		}

		public object Tag
		{
			get { return this.tag; }
			set { this.tag = value; }
		}

		protected bool ShouldSerializeTag()
		{
			return null != this.tag;
		}

		protected void ResetTag()
		{
			this.tag = null;
		}

		// The tag's type is written beside it (name + "Type") so that a value the formatter
		// hands back as text (SOAP) is read back as that type.
		protected void SerializeTag( SerializationInfo info, string name )
		{
			Utils.SerializeProperty( info, name, this.tag );
			info.AddValue( name + "Type", this.tag.GetType().AssemblyQualifiedName );
		}

		protected void DeserializeTag( SerializationInfo info, string name )
		{
			Type type = Type.GetType( info.GetString( name + "Type" ) );
			this.tag = Utils.ConvertValue( info.GetValue( name, typeof( object ) ), type, null );
		}

		protected void NotifyPropChange( Enum propId )
		{
			this.NotifyPropChange( propId, null );
		}

		protected void NotifyPropChange( Enum propId, PropChangeInfo trigger )
		{
			this.RaisePropChanged( new PropChangeInfo( this, propId, trigger ) );
		}

		// Raises SubObjectPropChanged with the given change as it is (AppearanceHolder passes
		// its appearance's changes on this way).
		internal void RaisePropChanged( PropChangeInfo propChange )
		{
			PropChangeEventHandler handler = this.subObjectPropChanged;

			if ( null != handler )
				handler( propChange );
		}

		// Hooked on the SubObjectPropChanged event of child objects.
		protected void SubObjectPropChangeHandler( PropChangeInfo propChange )
		{
			this.OnSubObjectPropChanged( propChange );
		}

		protected virtual void OnSubObjectPropChanged( PropChangeInfo propChange )
		{
		}

		public void Dispose()
		{
			if ( this.disposed )
				return;

			this.disposed = true;
			this.OnDispose();
		}

		protected virtual void OnDispose()
		{
		}
	}

	#endregion SubObjectBase

	#region KeyedSubObjectBase

	// Equality stays by reference: two objects with the same key are different objects.
	[Serializable]
	public abstract class KeyedSubObjectBase : SubObjectBase
	{
		private string key;

		protected KeyedSubObjectBase()
		{
		}

		protected KeyedSubObjectBase( string key )
		{
			this.key = key;
		}

		public string Key
		{
			get { return this.key; }
			set { this.key = value; }
		}

		protected bool ShouldSerializeKey()
		{
			return null != this.key && this.key.Length > 0;
		}

		protected void ResetKey()
		{
			this.key = null;
		}
	}

	#endregion KeyedSubObjectBase

	#region SR

	public static class SR
	{
		private static readonly ResourceManager resources =
			new ResourceManager( "Infragistics.SharedStrings", typeof( SR ).Assembly );

		public static string GetString( string name )
		{
			return resources.GetString( name, CultureInfo.CurrentUICulture );
		}
	}

	#endregion SR
}
