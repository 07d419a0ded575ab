#pragma warning disable 1591

namespace IlluminanceSelection {
	using System.Data.Linq;
	using System.Data.Linq.Mapping;
	using System.Data;
	using System.Linq.Expressions;
	using System.ComponentModel;
	using System;

	[global::System.Data.Linq.Mapping.DatabaseAttribute(Name="VisualLocalDB4")]
	public partial class IXRARIXCriteriaDataContext : System.Data.Linq.DataContext
	{
		
		private static System.Data.Linq.Mapping.MappingSource mappingSource = new AttributeMappingSource();
		
    #region Extensibility Method Definitions
    partial void OnCreated();
    #endregion
		
		public IXRARIXCriteriaDataContext() : 
				base(global::IlluminanceSelection.Properties.Settings.Default.VisualLocalDB4ConnectionString, mappingSource)
		{
			OnCreated();
		}
		
		public IXRARIXCriteriaDataContext(string connection) : 
				base(connection, mappingSource)
		{
			OnCreated();
		}
		
		public IXRARIXCriteriaDataContext(System.Data.IDbConnection connection) : 
				base(connection, mappingSource)
		{
			OnCreated();
		}
		
		public IXRARIXCriteriaDataContext(string connection, System.Data.Linq.Mapping.MappingSource mappingSource) : 
				base(connection, mappingSource)
		{
			OnCreated();
		}
		
		public IXRARIXCriteriaDataContext(System.Data.IDbConnection connection, System.Data.Linq.Mapping.MappingSource mappingSource) : 
				base(connection, mappingSource)
		{
			OnCreated();
		}
		
		public System.Data.Linq.Table<IXRARIXApplications_App> IXRARIXApplications_Apps
		{
			get
			{
				return this.GetTable<IXRARIXApplications_App>();
			}
		}
		
		public System.Data.Linq.Table<IXRARIXApplications_Task> IXRARIXApplications_Tasks
		{
			get
			{
				return this.GetTable<IXRARIXApplications_Task>();
			}
		}
		
		public System.Data.Linq.Table<IXRARIXApplications_ECat> IXRARIXApplications_ECats
		{
			get
			{
				return this.GetTable<IXRARIXApplications_ECat>();
			}
		}
		
		public System.Data.Linq.Table<IXRARIXApplications_Note> IXRARIXApplications_Notes
		{
			get
			{
				return this.GetTable<IXRARIXApplications_Note>();
			}
		}
	}
	
	[global::System.Data.Linq.Mapping.TableAttribute(Name="dbo.IXRARIXApplications_Apps")]
	public partial class IXRARIXApplications_App : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		private int _ID;
		
		private System.Nullable<int> _TaskID;
		
		private System.Nullable<int> _Daylighting;
		
		private System.Nullable<int> _Veiling;
		
		private System.Nullable<int> _Task_Room;
		
		private string _Ev_Value;
		
		private string _Ev_Units;
		
		private System.Nullable<int> _Ev_NoteID;
		
		private string _Ev_Gauge;
		
		private string _Ev_Location;
		
		private System.Nullable<double> _Ev_MaxAve;
		
		private System.Nullable<double> _Ev_AvgMin;
		
		private System.Nullable<int> _Ev_AvgMinNoteID;
		
		private System.Nullable<double> _Ev_MaxMin;
		
		private System.Nullable<int> _Ev_MaxMinNoteID;
		
		private System.Nullable<double> _CvMax;
		
		private string _Eh_Value;
		
		private string _Eh_Units;
		
		private System.Nullable<int> _Eh_NoteID;
		
		private string _Eh_Gauge;
		
		private string _Eh_Location;
		
		private System.Nullable<double> _Eh_MaxAve;
		
		private System.Nullable<double> _Eh_AvgMin;
		
		private System.Nullable<int> _Eh_AvgMinNoteID;
		
		private System.Nullable<double> _Eh_MaxMin;
		
		private System.Nullable<int> _Eh_MaxMinNoteID;
		
		private System.Nullable<int> _NoteID1;
		
		private System.Nullable<int> _NoteID2;
		
		private System.Nullable<int> _NoteID3;
		
		private System.Nullable<int> _NoteID4;
		
		private System.Nullable<int> _NoteID5;
		
		private System.Nullable<int> _NoteID6;
		
		private System.Nullable<int> _NoteID7;
		
		private System.Nullable<int> _NoteID8;
		
		private System.Nullable<int> _NoteID9;
		
		private System.Nullable<int> _NoteID10;
		
		private System.Nullable<int> _NoteID11;
		
		private System.Nullable<int> _NoteID12;
		
		private System.Nullable<int> _NoteID_ClassNote;
		
    #region Extensibility Method Definitions
    partial void OnCreated();
    partial void OnIDChanging(int value);
    partial void OnIDChanged();
    partial void OnTaskIDChanging(System.Nullable<int> value);
    partial void OnTaskIDChanged();
    partial void OnDaylightingChanging(System.Nullable<int> value);
    partial void OnDaylightingChanged();
    partial void OnVeilingChanging(System.Nullable<int> value);
    partial void OnVeilingChanged();
    partial void OnTask_RoomChanging(System.Nullable<int> value);
    partial void OnTask_RoomChanged();
    partial void OnEv_ValueChanging(string value);
    partial void OnEv_ValueChanged();
    partial void OnEv_UnitsChanging(string value);
    partial void OnEv_UnitsChanged();
    partial void OnEv_NoteIDChanging(System.Nullable<int> value);
    partial void OnEv_NoteIDChanged();
    partial void OnEv_GaugeChanging(string value);
    partial void OnEv_GaugeChanged();
    partial void OnEv_LocationChanging(string value);
    partial void OnEv_LocationChanged();
    partial void OnEv_MaxAveChanging(System.Nullable<double> value);
    partial void OnEv_MaxAveChanged();
    partial void OnEv_AvgMinChanging(System.Nullable<double> value);
    partial void OnEv_AvgMinChanged();
    partial void OnEv_AvgMinNoteIDChanging(System.Nullable<int> value);
    partial void OnEv_AvgMinNoteIDChanged();
    partial void OnEv_MaxMinChanging(System.Nullable<double> value);
    partial void OnEv_MaxMinChanged();
    partial void OnEv_MaxMinNoteIDChanging(System.Nullable<int> value);
    partial void OnEv_MaxMinNoteIDChanged();
    partial void OnCvMaxChanging(System.Nullable<double> value);
    partial void OnCvMaxChanged();
    partial void OnEh_ValueChanging(string value);
    partial void OnEh_ValueChanged();
    partial void OnEh_UnitsChanging(string value);
    partial void OnEh_UnitsChanged();
    partial void OnEh_NoteIDChanging(System.Nullable<int> value);
    partial void OnEh_NoteIDChanged();
    partial void OnEh_GaugeChanging(string value);
    partial void OnEh_GaugeChanged();
    partial void OnEh_LocationChanging(string value);
    partial void OnEh_LocationChanged();
    partial void OnEh_MaxAveChanging(System.Nullable<double> value);
    partial void OnEh_MaxAveChanged();
    partial void OnEh_AvgMinChanging(System.Nullable<double> value);
    partial void OnEh_AvgMinChanged();
    partial void OnEh_AvgMinNoteIDChanging(System.Nullable<int> value);
    partial void OnEh_AvgMinNoteIDChanged();
    partial void OnEh_MaxMinChanging(System.Nullable<double> value);
    partial void OnEh_MaxMinChanged();
    partial void OnEh_MaxMinNoteIDChanging(System.Nullable<int> value);
    partial void OnEh_MaxMinNoteIDChanged();
    partial void OnNoteID1Changing(System.Nullable<int> value);
    partial void OnNoteID1Changed();
    partial void OnNoteID2Changing(System.Nullable<int> value);
    partial void OnNoteID2Changed();
    partial void OnNoteID3Changing(System.Nullable<int> value);
    partial void OnNoteID3Changed();
    partial void OnNoteID4Changing(System.Nullable<int> value);
    partial void OnNoteID4Changed();
    partial void OnNoteID5Changing(System.Nullable<int> value);
    partial void OnNoteID5Changed();
    partial void OnNoteID6Changing(System.Nullable<int> value);
    partial void OnNoteID6Changed();
    partial void OnNoteID7Changing(System.Nullable<int> value);
    partial void OnNoteID7Changed();
    partial void OnNoteID8Changing(System.Nullable<int> value);
    partial void OnNoteID8Changed();
    partial void OnNoteID9Changing(System.Nullable<int> value);
    partial void OnNoteID9Changed();
    partial void OnNoteID10Changing(System.Nullable<int> value);
    partial void OnNoteID10Changed();
    partial void OnNoteID11Changing(System.Nullable<int> value);
    partial void OnNoteID11Changed();
    partial void OnNoteID12Changing(System.Nullable<int> value);
    partial void OnNoteID12Changed();
    partial void OnNoteID_ClassNoteChanging(System.Nullable<int> value);
    partial void OnNoteID_ClassNoteChanged();
    #endregion
		
    public IXRARIXApplications_App()
		{
			OnCreated();
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ID", AutoSync=AutoSync.OnInsert, DbType="Int NOT NULL IDENTITY", IsPrimaryKey=true, IsDbGenerated=true)]
		public int ID
		{
			get
			{
				return this._ID;
			}
			set
			{
				if ((this._ID != value))
				{
					this.OnIDChanging(value);
					this.SendPropertyChanging();
					this._ID = value;
					this.SendPropertyChanged("ID");
					this.OnIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_TaskID", DbType="Int")]
		public System.Nullable<int> TaskID
		{
			get
			{
				return this._TaskID;
			}
			set
			{
				if ((this._TaskID != value))
				{
					this.OnTaskIDChanging(value);
					this.SendPropertyChanging();
					this._TaskID = value;
					this.SendPropertyChanged("TaskID");
					this.OnTaskIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Daylighting", DbType="Int")]
		public System.Nullable<int> Daylighting
		{
			get
			{
				return this._Daylighting;
			}
			set
			{
				if ((this._Daylighting != value))
				{
					this.OnDaylightingChanging(value);
					this.SendPropertyChanging();
					this._Daylighting = value;
					this.SendPropertyChanged("Daylighting");
					this.OnDaylightingChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Veiling", DbType="Int")]
		public System.Nullable<int> Veiling
		{
			get
			{
				return this._Veiling;
			}
			set
			{
				if ((this._Veiling != value))
				{
					this.OnVeilingChanging(value);
					this.SendPropertyChanging();
					this._Veiling = value;
					this.SendPropertyChanged("Veiling");
					this.OnVeilingChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Task_Room", DbType="Int")]
		public System.Nullable<int> Task_Room
		{
			get
			{
				return this._Task_Room;
			}
			set
			{
				if ((this._Task_Room != value))
				{
					this.OnTask_RoomChanging(value);
					this.SendPropertyChanging();
					this._Task_Room = value;
					this.SendPropertyChanged("Task_Room");
					this.OnTask_RoomChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Ev_Value", DbType="VarChar(5)")]
		public string Ev_Value
		{
			get
			{
				return this._Ev_Value;
			}
			set
			{
				if ((this._Ev_Value != value))
				{
					this.OnEv_ValueChanging(value);
					this.SendPropertyChanging();
					this._Ev_Value = value;
					this.SendPropertyChanged("Ev_Value");
					this.OnEv_ValueChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Ev_Units", DbType="VarChar(50)")]
		public string Ev_Units
		{
			get
			{
				return this._Ev_Units;
			}
			set
			{
				if ((this._Ev_Units != value))
				{
					this.OnEv_UnitsChanging(value);
					this.SendPropertyChanging();
					this._Ev_Units = value;
					this.SendPropertyChanged("Ev_Units");
					this.OnEv_UnitsChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Ev_NoteID", DbType="Int")]
		public System.Nullable<int> Ev_NoteID
		{
			get
			{
				return this._Ev_NoteID;
			}
			set
			{
				if ((this._Ev_NoteID != value))
				{
					this.OnEv_NoteIDChanging(value);
					this.SendPropertyChanging();
					this._Ev_NoteID = value;
					this.SendPropertyChanged("Ev_NoteID");
					this.OnEv_NoteIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Ev_Gauge", DbType="VarChar(50)")]
		public string Ev_Gauge
		{
			get
			{
				return this._Ev_Gauge;
			}
			set
			{
				if ((this._Ev_Gauge != value))
				{
					this.OnEv_GaugeChanging(value);
					this.SendPropertyChanging();
					this._Ev_Gauge = value;
					this.SendPropertyChanged("Ev_Gauge");
					this.OnEv_GaugeChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Ev_Location", DbType="VarChar(256)")]
		public string Ev_Location
		{
			get
			{
				return this._Ev_Location;
			}
			set
			{
				if ((this._Ev_Location != value))
				{
					this.OnEv_LocationChanging(value);
					this.SendPropertyChanging();
					this._Ev_Location = value;
					this.SendPropertyChanged("Ev_Location");
					this.OnEv_LocationChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Ev_MaxAve", DbType="Float")]
		public System.Nullable<double> Ev_MaxAve
		{
			get
			{
				return this._Ev_MaxAve;
			}
			set
			{
				if ((this._Ev_MaxAve != value))
				{
					this.OnEv_MaxAveChanging(value);
					this.SendPropertyChanging();
					this._Ev_MaxAve = value;
					this.SendPropertyChanged("Ev_MaxAve");
					this.OnEv_MaxAveChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Ev_AvgMin", DbType="Float")]
		public System.Nullable<double> Ev_AvgMin
		{
			get
			{
				return this._Ev_AvgMin;
			}
			set
			{
				if ((this._Ev_AvgMin != value))
				{
					this.OnEv_AvgMinChanging(value);
					this.SendPropertyChanging();
					this._Ev_AvgMin = value;
					this.SendPropertyChanged("Ev_AvgMin");
					this.OnEv_AvgMinChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Ev_AvgMinNoteID", DbType="Int")]
		public System.Nullable<int> Ev_AvgMinNoteID
		{
			get
			{
				return this._Ev_AvgMinNoteID;
			}
			set
			{
				if ((this._Ev_AvgMinNoteID != value))
				{
					this.OnEv_AvgMinNoteIDChanging(value);
					this.SendPropertyChanging();
					this._Ev_AvgMinNoteID = value;
					this.SendPropertyChanged("Ev_AvgMinNoteID");
					this.OnEv_AvgMinNoteIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Ev_MaxMin", DbType="Float")]
		public System.Nullable<double> Ev_MaxMin
		{
			get
			{
				return this._Ev_MaxMin;
			}
			set
			{
				if ((this._Ev_MaxMin != value))
				{
					this.OnEv_MaxMinChanging(value);
					this.SendPropertyChanging();
					this._Ev_MaxMin = value;
					this.SendPropertyChanged("Ev_MaxMin");
					this.OnEv_MaxMinChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Ev_MaxMinNoteID", DbType="Int")]
		public System.Nullable<int> Ev_MaxMinNoteID
		{
			get
			{
				return this._Ev_MaxMinNoteID;
			}
			set
			{
				if ((this._Ev_MaxMinNoteID != value))
				{
					this.OnEv_MaxMinNoteIDChanging(value);
					this.SendPropertyChanging();
					this._Ev_MaxMinNoteID = value;
					this.SendPropertyChanged("Ev_MaxMinNoteID");
					this.OnEv_MaxMinNoteIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CvMax", DbType="Float")]
		public System.Nullable<double> CvMax
		{
			get
			{
				return this._CvMax;
			}
			set
			{
				if ((this._CvMax != value))
				{
					this.OnCvMaxChanging(value);
					this.SendPropertyChanging();
					this._CvMax = value;
					this.SendPropertyChanged("CvMax");
					this.OnCvMaxChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Eh_Value", DbType="VarChar(5)")]
		public string Eh_Value
		{
			get
			{
				return this._Eh_Value;
			}
			set
			{
				if ((this._Eh_Value != value))
				{
					this.OnEh_ValueChanging(value);
					this.SendPropertyChanging();
					this._Eh_Value = value;
					this.SendPropertyChanged("Eh_Value");
					this.OnEh_ValueChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Eh_Units", DbType="VarChar(50)")]
		public string Eh_Units
		{
			get
			{
				return this._Eh_Units;
			}
			set
			{
				if ((this._Eh_Units != value))
				{
					this.OnEh_UnitsChanging(value);
					this.SendPropertyChanging();
					this._Eh_Units = value;
					this.SendPropertyChanged("Eh_Units");
					this.OnEh_UnitsChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Eh_NoteID", DbType="Int")]
		public System.Nullable<int> Eh_NoteID
		{
			get
			{
				return this._Eh_NoteID;
			}
			set
			{
				if ((this._Eh_NoteID != value))
				{
					this.OnEh_NoteIDChanging(value);
					this.SendPropertyChanging();
					this._Eh_NoteID = value;
					this.SendPropertyChanged("Eh_NoteID");
					this.OnEh_NoteIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Eh_Gauge", DbType="VarChar(50)")]
		public string Eh_Gauge
		{
			get
			{
				return this._Eh_Gauge;
			}
			set
			{
				if ((this._Eh_Gauge != value))
				{
					this.OnEh_GaugeChanging(value);
					this.SendPropertyChanging();
					this._Eh_Gauge = value;
					this.SendPropertyChanged("Eh_Gauge");
					this.OnEh_GaugeChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Eh_Location", DbType="VarChar(256)")]
		public string Eh_Location
		{
			get
			{
				return this._Eh_Location;
			}
			set
			{
				if ((this._Eh_Location != value))
				{
					this.OnEh_LocationChanging(value);
					this.SendPropertyChanging();
					this._Eh_Location = value;
					this.SendPropertyChanged("Eh_Location");
					this.OnEh_LocationChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Eh_MaxAve", DbType="Float")]
		public System.Nullable<double> Eh_MaxAve
		{
			get
			{
				return this._Eh_MaxAve;
			}
			set
			{
				if ((this._Eh_MaxAve != value))
				{
					this.OnEh_MaxAveChanging(value);
					this.SendPropertyChanging();
					this._Eh_MaxAve = value;
					this.SendPropertyChanged("Eh_MaxAve");
					this.OnEh_MaxAveChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Eh_AvgMin", DbType="Float")]
		public System.Nullable<double> Eh_AvgMin
		{
			get
			{
				return this._Eh_AvgMin;
			}
			set
			{
				if ((this._Eh_AvgMin != value))
				{
					this.OnEh_AvgMinChanging(value);
					this.SendPropertyChanging();
					this._Eh_AvgMin = value;
					this.SendPropertyChanged("Eh_AvgMin");
					this.OnEh_AvgMinChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Eh_AvgMinNoteID", DbType="Int")]
		public System.Nullable<int> Eh_AvgMinNoteID
		{
			get
			{
				return this._Eh_AvgMinNoteID;
			}
			set
			{
				if ((this._Eh_AvgMinNoteID != value))
				{
					this.OnEh_AvgMinNoteIDChanging(value);
					this.SendPropertyChanging();
					this._Eh_AvgMinNoteID = value;
					this.SendPropertyChanged("Eh_AvgMinNoteID");
					this.OnEh_AvgMinNoteIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Eh_MaxMin", DbType="Float")]
		public System.Nullable<double> Eh_MaxMin
		{
			get
			{
				return this._Eh_MaxMin;
			}
			set
			{
				if ((this._Eh_MaxMin != value))
				{
					this.OnEh_MaxMinChanging(value);
					this.SendPropertyChanging();
					this._Eh_MaxMin = value;
					this.SendPropertyChanged("Eh_MaxMin");
					this.OnEh_MaxMinChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Eh_MaxMinNoteID", DbType="Int")]
		public System.Nullable<int> Eh_MaxMinNoteID
		{
			get
			{
				return this._Eh_MaxMinNoteID;
			}
			set
			{
				if ((this._Eh_MaxMinNoteID != value))
				{
					this.OnEh_MaxMinNoteIDChanging(value);
					this.SendPropertyChanging();
					this._Eh_MaxMinNoteID = value;
					this.SendPropertyChanged("Eh_MaxMinNoteID");
					this.OnEh_MaxMinNoteIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NoteID1", DbType="Int")]
		public System.Nullable<int> NoteID1
		{
			get
			{
				return this._NoteID1;
			}
			set
			{
				if ((this._NoteID1 != value))
				{
					this.OnNoteID1Changing(value);
					this.SendPropertyChanging();
					this._NoteID1 = value;
					this.SendPropertyChanged("NoteID1");
					this.OnNoteID1Changed();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NoteID2", DbType="Int")]
		public System.Nullable<int> NoteID2
		{
			get
			{
				return this._NoteID2;
			}
			set
			{
				if ((this._NoteID2 != value))
				{
					this.OnNoteID2Changing(value);
					this.SendPropertyChanging();
					this._NoteID2 = value;
					this.SendPropertyChanged("NoteID2");
					this.OnNoteID2Changed();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NoteID3", DbType="Int")]
		public System.Nullable<int> NoteID3
		{
			get
			{
				return this._NoteID3;
			}
			set
			{
				if ((this._NoteID3 != value))
				{
					this.OnNoteID3Changing(value);
					this.SendPropertyChanging();
					this._NoteID3 = value;
					this.SendPropertyChanged("NoteID3");
					this.OnNoteID3Changed();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NoteID4", DbType="Int")]
		public System.Nullable<int> NoteID4
		{
			get
			{
				return this._NoteID4;
			}
			set
			{
				if ((this._NoteID4 != value))
				{
					this.OnNoteID4Changing(value);
					this.SendPropertyChanging();
					this._NoteID4 = value;
					this.SendPropertyChanged("NoteID4");
					this.OnNoteID4Changed();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NoteID5", DbType="Int")]
		public System.Nullable<int> NoteID5
		{
			get
			{
				return this._NoteID5;
			}
			set
			{
				if ((this._NoteID5 != value))
				{
					this.OnNoteID5Changing(value);
					this.SendPropertyChanging();
					this._NoteID5 = value;
					this.SendPropertyChanged("NoteID5");
					this.OnNoteID5Changed();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NoteID6", DbType="Int")]
		public System.Nullable<int> NoteID6
		{
			get
			{
				return this._NoteID6;
			}
			set
			{
				if ((this._NoteID6 != value))
				{
					this.OnNoteID6Changing(value);
					this.SendPropertyChanging();
					this._NoteID6 = value;
					this.SendPropertyChanged("NoteID6");
					this.OnNoteID6Changed();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NoteID7", DbType="Int")]
		public System.Nullable<int> NoteID7
		{
			get
			{
				return this._NoteID7;
			}
			set
			{
				if ((this._NoteID7 != value))
				{
					this.OnNoteID7Changing(value);
					this.SendPropertyChanging();
					this._NoteID7 = value;
					this.SendPropertyChanged("NoteID7");
					this.OnNoteID7Changed();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NoteID8", DbType="Int")]
		public System.Nullable<int> NoteID8
		{
			get
			{
				return this._NoteID8;
			}
			set
			{
				if ((this._NoteID8 != value))
				{
					this.OnNoteID8Changing(value);
					this.SendPropertyChanging();
					this._NoteID8 = value;
					this.SendPropertyChanged("NoteID8");
					this.OnNoteID8Changed();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NoteID9", DbType="Int")]
		public System.Nullable<int> NoteID9
		{
			get
			{
				return this._NoteID9;
			}
			set
			{
				if ((this._NoteID9 != value))
				{
					this.OnNoteID9Changing(value);
					this.SendPropertyChanging();
					this._NoteID9 = value;
					this.SendPropertyChanged("NoteID9");
					this.OnNoteID9Changed();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NoteID10", DbType="Int")]
		public System.Nullable<int> NoteID10
		{
			get
			{
				return this._NoteID10;
			}
			set
			{
				if ((this._NoteID10 != value))
				{
					this.OnNoteID10Changing(value);
					this.SendPropertyChanging();
					this._NoteID10 = value;
					this.SendPropertyChanged("NoteID10");
					this.OnNoteID10Changed();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NoteID11", DbType="Int")]
		public System.Nullable<int> NoteID11
		{
			get
			{
				return this._NoteID11;
			}
			set
			{
				if ((this._NoteID11 != value))
				{
					this.OnNoteID11Changing(value);
					this.SendPropertyChanging();
					this._NoteID11 = value;
					this.SendPropertyChanged("NoteID11");
					this.OnNoteID11Changed();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NoteID12", DbType="Int")]
		public System.Nullable<int> NoteID12
		{
			get
			{
				return this._NoteID12;
			}
			set
			{
				if ((this._NoteID12 != value))
				{
					this.OnNoteID12Changing(value);
					this.SendPropertyChanging();
					this._NoteID12 = value;
					this.SendPropertyChanged("NoteID12");
					this.OnNoteID12Changed();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NoteID_ClassNote", DbType="Int")]
		public System.Nullable<int> NoteID_ClassNote
		{
			get
			{
				return this._NoteID_ClassNote;
			}
			set
			{
				if ((this._NoteID_ClassNote != value))
				{
					this.OnNoteID_ClassNoteChanging(value);
					this.SendPropertyChanging();
					this._NoteID_ClassNote = value;
					this.SendPropertyChanged("NoteID_ClassNote");
					this.OnNoteID_ClassNoteChanged();
				}
			}
		}
		
		public event PropertyChangingEventHandler PropertyChanging;
		
		public event PropertyChangedEventHandler PropertyChanged;
		
		protected virtual void SendPropertyChanging()
		{
			if ((this.PropertyChanging != null))
			{
				this.PropertyChanging(this, emptyChangingEventArgs);
			}
		}
		
		protected virtual void SendPropertyChanged(String propertyName)
		{
			if ((this.PropertyChanged != null))
			{
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}
	}
	
	[global::System.Data.Linq.Mapping.TableAttribute(Name="dbo.IXRARIXApplications_Tasks")]
	public partial class IXRARIXApplications_Task : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		private int _ID;
		
		private string _Name;
		
		private System.Nullable<int> _Parent;
		
		private System.Nullable<int> _TaskLinkID;
		
		private System.Nullable<int> _ApplicationID;
		
		private System.Nullable<int> _NoteID;
		
		private System.Nullable<int> _SpreadSheetID;
		
    #region Extensibility Method Definitions
    partial void OnCreated();
    partial void OnIDChanging(int value);
    partial void OnIDChanged();
    partial void OnNameChanging(string value);
    partial void OnNameChanged();
    partial void OnParentChanging(System.Nullable<int> value);
    partial void OnParentChanged();
    partial void OnTaskLinkIDChanging(System.Nullable<int> value);
    partial void OnTaskLinkIDChanged();
    partial void OnApplicationIDChanging(System.Nullable<int> value);
    partial void OnApplicationIDChanged();
    partial void OnNoteIDChanging(System.Nullable<int> value);
    partial void OnNoteIDChanged();
    partial void OnSpreadSheetIDChanging(System.Nullable<int> value);
    partial void OnSpreadSheetIDChanged();
    #endregion
		
    public IXRARIXApplications_Task()
		{
			OnCreated();
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ID", AutoSync=AutoSync.OnInsert, DbType="Int NOT NULL IDENTITY", IsPrimaryKey=true, IsDbGenerated=true)]
		public int ID
		{
			get
			{
				return this._ID;
			}
			set
			{
				if ((this._ID != value))
				{
					this.OnIDChanging(value);
					this.SendPropertyChanging();
					this._ID = value;
					this.SendPropertyChanged("ID");
					this.OnIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Name", DbType="VarChar(100)")]
		public string Name
		{
			get
			{
				return this._Name;
			}
			set
			{
				if ((this._Name != value))
				{
					this.OnNameChanging(value);
					this.SendPropertyChanging();
					this._Name = value;
					this.SendPropertyChanged("Name");
					this.OnNameChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Parent", DbType="Int")]
		public System.Nullable<int> Parent
		{
			get
			{
				return this._Parent;
			}
			set
			{
				if ((this._Parent != value))
				{
					this.OnParentChanging(value);
					this.SendPropertyChanging();
					this._Parent = value;
					this.SendPropertyChanged("Parent");
					this.OnParentChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_TaskLinkID", DbType="Int")]
		public System.Nullable<int> TaskLinkID
		{
			get
			{
				return this._TaskLinkID;
			}
			set
			{
				if ((this._TaskLinkID != value))
				{
					this.OnTaskLinkIDChanging(value);
					this.SendPropertyChanging();
					this._TaskLinkID = value;
					this.SendPropertyChanged("TaskLinkID");
					this.OnTaskLinkIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApplicationID", DbType="Int")]
		public System.Nullable<int> ApplicationID
		{
			get
			{
				return this._ApplicationID;
			}
			set
			{
				if ((this._ApplicationID != value))
				{
					this.OnApplicationIDChanging(value);
					this.SendPropertyChanging();
					this._ApplicationID = value;
					this.SendPropertyChanged("ApplicationID");
					this.OnApplicationIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NoteID", DbType="Int")]
		public System.Nullable<int> NoteID
		{
			get
			{
				return this._NoteID;
			}
			set
			{
				if ((this._NoteID != value))
				{
					this.OnNoteIDChanging(value);
					this.SendPropertyChanging();
					this._NoteID = value;
					this.SendPropertyChanged("NoteID");
					this.OnNoteIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SpreadSheetID", DbType="Int")]
		public System.Nullable<int> SpreadSheetID
		{
			get
			{
				return this._SpreadSheetID;
			}
			set
			{
				if ((this._SpreadSheetID != value))
				{
					this.OnSpreadSheetIDChanging(value);
					this.SendPropertyChanging();
					this._SpreadSheetID = value;
					this.SendPropertyChanged("SpreadSheetID");
					this.OnSpreadSheetIDChanged();
				}
			}
		}
		
		public event PropertyChangingEventHandler PropertyChanging;
		
		public event PropertyChangedEventHandler PropertyChanged;
		
		protected virtual void SendPropertyChanging()
		{
			if ((this.PropertyChanging != null))
			{
				this.PropertyChanging(this, emptyChangingEventArgs);
			}
		}
		
		protected virtual void SendPropertyChanged(String propertyName)
		{
			if ((this.PropertyChanged != null))
			{
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}
	}
}
#pragma warning restore 1591
