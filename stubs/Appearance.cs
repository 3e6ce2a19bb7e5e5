// Stand-in for outside code: the appearance objects of the base library (*.Win), written from
// their callers in the tree's column classes (drawing reads only the three colors here).
using System;
using System.Collections;
using System.Drawing;
using System.Runtime.Serialization;
using Infragistics.Shared;

namespace Infragistics.Win
{
	#region AppearanceBase

	// A change of a color is raised with the AppearancePropFlags bit of that color as its id.
	[Serializable]
	public abstract class AppearanceBase : KeyedSubObjectBase
	{
		/// <summary>
		/// Only these three colors are kept here; the library's appearance also carries fonts,
		/// images, alignment and further colors.
		/// </summary>
		private Color backColor = Color.Empty;
		private Color foreColor = Color.Empty;
		private Color borderColor = Color.Empty;

		protected AppearanceBase( string key ) : base( key )
		{
		}

		public Color BackColor
		{
			get { return this.backColor; }
			set { this.SetColor( ref this.backColor, value, AppearancePropFlags.BackColor ); }
		}

		public Color ForeColor
		{
			get { return this.foreColor; }
			set { this.SetColor( ref this.foreColor, value, AppearancePropFlags.ForeColor ); }
		}

		public Color BorderColor
		{
			get { return this.borderColor; }
			set { this.SetColor( ref this.borderColor, value, AppearancePropFlags.BorderColor ); }
		}

		private void SetColor( ref Color field, Color value, AppearancePropFlags propId )
		{
			if ( field == value )
				return;

			field = value;
			this.NotifyPropChange( propId );
		}

		// True when any color is set.
		public bool ShouldSerialize()
		{
			return !this.backColor.IsEmpty || !this.foreColor.IsEmpty || !this.borderColor.IsEmpty;
		}

		protected void WriteColors( SerializationInfo info )
		{
			info.AddValue( "Key", this.Key );
			info.AddValue( "BackColor", this.backColor );
			info.AddValue( "ForeColor", this.foreColor );
			info.AddValue( "BorderColor", this.borderColor );

			if ( this.ShouldSerializeTag() )
				this.SerializeTag( info, "Tag" );
		}

		protected void ReadColors( SerializationInfo info )
		{
			this.Key = info.GetString( "Key" );
			this.backColor = (Color)info.GetValue( "BackColor", typeof( Color ) );
			this.foreColor = (Color)info.GetValue( "ForeColor", typeof( Color ) );
			this.borderColor = (Color)info.GetValue( "BorderColor", typeof( Color ) );

			foreach ( SerializationEntry entry in info )
			{
				if ( entry.Name == "Tag" )
					this.DeserializeTag( info, "Tag" );
			}
		}
	}

	#endregion AppearanceBase

	#region Appearance

	[Serializable]
	public class Appearance : AppearanceBase, ISerializable
	{
		public Appearance() : base( null )
		{
		}

		public Appearance( string key ) : base( key )
		{
		}

		protected Appearance( SerializationInfo info, StreamingContext context ) : base( null )
		{
			this.ReadColors( info );
		}

		void ISerializable.GetObjectData( SerializationInfo info, StreamingContext context )
		{
			this.WriteColors( info );
		}
	}

	#endregion Appearance

	#region AppearancesCollection

	// The appearances of a control, found by key.
	public class AppearancesCollection
	{
		private ArrayList list = new ArrayList();

		// The appearance with that key, or null.
		public AppearanceBase this[ string key ]
		{
			get
			{
				foreach ( AppearanceBase appearance in this.list )
				{
					if ( appearance.Key == key )
						return appearance;
				}

				return null;
			}
		}

		public bool Contains( AppearanceBase appearance )
		{
			return this.list.Contains( appearance );
		}

		public Appearance Add( string key )
		{
			Appearance appearance = new Appearance( key );
			this.list.Add( appearance );
			return appearance;
		}
	}

	#endregion AppearancesCollection

	#region AppearanceHolder

	// Holds the appearance of one property of its owner. An appearance that belongs to the
	// holder's Collection is written by its key and found again there once Collection is set.
	[Serializable]
	public class AppearanceHolder : SubObjectBase, ISerializable, IDeserializationCallback
	{
		private AppearancesCollection collection;
		private AppearanceBase appearance;
		private string appearanceKey;

		public AppearanceHolder()
		{
		}

		public AppearancesCollection Collection
		{
			get { return this.collection; }
			set
			{
				this.collection = value;
				this.ResolveKey();
			}
		}

		// Created on first read.
		public AppearanceBase Appearance
		{
			get
			{
				if ( null == this.RootAppearance )
					this.Hook( new Appearance() );

				return this.appearance;
			}
			set
			{
				this.appearanceKey = null;
				this.Hook( value );
			}
		}

		public bool HasAppearance
		{
			get { return null != this.appearance || null != this.appearanceKey; }
		}

		// The held appearance, without creating one.
		public AppearanceBase RootAppearance
		{
			get
			{
				this.ResolveKey();
				return this.appearance;
			}
		}

		public bool ShouldSerialize()
		{
			return null != this.appearanceKey
				|| ( null != this.appearance && ( this.IsCollectionMember || this.appearance.ShouldSerialize() ) );
		}

		public void Reset()
		{
			this.appearanceKey = null;
			this.Hook( null );
		}

		private bool IsCollectionMember
		{
			get { return null != this.collection && this.collection.Contains( this.appearance ); }
		}

		private void ResolveKey()
		{
			if ( null == this.appearanceKey || null == this.collection )
				return;

			AppearanceBase found = this.collection[ this.appearanceKey ];

			if ( null != found )
			{
				this.appearanceKey = null;
				this.Hook( found );
			}
		}

		private void Hook( AppearanceBase value )
		{
			if ( null != this.appearance )
				this.appearance.SubObjectPropChanged -= this.SubObjectPropChangeHandler;

			this.appearance = value;

			if ( null != this.appearance )
				this.appearance.SubObjectPropChanged += this.SubObjectPropChangeHandler;
		}

		// A change inside the appearance is passed on as it is, with the appearance as Source.
		protected override void OnSubObjectPropChanged( PropChangeInfo propChange )
		{
			this.RaisePropChanged( propChange );
		}

		protected AppearanceHolder( SerializationInfo info, StreamingContext context )
		{
			foreach ( SerializationEntry entry in info )
			{
				if ( entry.Name == "AppearanceKey" )
					this.appearanceKey = (string)entry.Value;
				else if ( entry.Name == "Appearance" )
					this.appearance = (AppearanceBase)entry.Value;
			}
		}

		void ISerializable.GetObjectData( SerializationInfo info, StreamingContext context )
		{
			if ( this.IsCollectionMember )
				info.AddValue( "AppearanceKey", this.appearance.Key );
			else if ( null != this.appearanceKey )
				info.AddValue( "AppearanceKey", this.appearanceKey );
			else
				info.AddValue( "Appearance", this.appearance );
		}

		void IDeserializationCallback.OnDeserialization( object sender )
		{
			if ( null != this.appearance )
				this.appearance.SubObjectPropChanged += this.SubObjectPropChangeHandler;
		}
	}

	#endregion AppearanceHolder
}
