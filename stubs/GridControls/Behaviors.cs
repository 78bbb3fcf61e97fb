// Stand-in for the grid library that the pages use, which can't be had here: the bands' behaviours,
// columns, summaries and event arguments, written from the pages' calls. WebHierarchicalDataGrid.cs
// carries them out.
using System;
using System.Collections.Generic;

namespace Infragistics.Web.UI.GridControls
{
    /// <summary>
    /// Declares the grid's bands, behaviours, columns, row items, summaries and event arguments.
    /// Each behaviour is made once per type by CreateBehavior, and its property on
    /// BehaviorCollection reads it back. Until then that property gives null.
    /// </summary>
    public interface IBand
    {
        BehaviorCollection Behaviors { get; }
        string DataMember { get; set; }
        string DataKeyFields { get; set; }
    }

    public class BandEventArgs : EventArgs { public IBand Band { get; internal set; } }
    public class RowEventArgs : EventArgs { public GridRecord Row { get; internal set; } }
    public class DataBindingEventArgs : EventArgs { }
    public class CustomSummaryEventArgs : EventArgs { public Summary Summary { get; internal set; } }
    public delegate object CustomSummaryEventHandler(object sender, CustomSummaryEventArgs e);

    public class ControlDataItem { public object Value { get; internal set; } }

    public class GridRecordItemCollection : Dictionary<string, ControlDataItem>
    {
        public ControlDataItem FindItemByKey(string key) => TryGetValue(key, out var item) ? item : null;
    }

    public class GridRecord
    {
        public GridRecordItemCollection Items { get; } = new GridRecordItemCollection();
        internal System.Data.DataRow DataRow;
        internal List<ContainerGrid> Children = new List<ContainerGrid>();
    }

    public class ColumnHeader { public string Text { get; set; } }

    public class BoundDataField
    {
        public string Key { get; set; }
        public string DataFieldName { get; set; }
        public ColumnHeader Header { get; } = new ColumnHeader();
    }

    public class Behavior
    {
        public bool Enabled { get; set; } = true;
        public bool EnableInheritance { get; set; }
    }

    // The behaviours that CreateBehavior made, one of each type.
    public class BehaviorCollection
    {
        readonly Dictionary<Type, Behavior> _behaviors = new Dictionary<Type, Behavior>();

        public T CreateBehavior<T>() where T : Behavior, new()
        {
            var behavior = new T();
            _behaviors[typeof(T)] = behavior;
            return behavior;
        }

        T Get<T>() where T : Behavior => _behaviors.TryGetValue(typeof(T), out var b) ? (T)b : null;
        public Activation Activation => Get<Activation>();
        public EditingCore EditingCore => Get<EditingCore>();
        public RowAdding RowAdding => Get<RowAdding>();
        public RowDeleting RowDeleting => Get<RowDeleting>();
        public CellEditing CellEditing => Get<CellEditing>();
        public SummaryRow SummaryRow => Get<SummaryRow>();
    }

    // Key and focus settings for a browser's script; the grid's plain form fields need none.
    public class EditModeActions
    {
        public bool EnableF2 { get; set; }
        public bool EnableOnActive { get; set; }
        public bool EnableOnKeyPress { get; set; }
    }

    public enum AddNewRowAlignment { Top, Bottom }

    public class Activation : Behavior { }
    public class EditingCore : Behavior { public BehaviorCollection Behaviors { get; } = new BehaviorCollection(); }
    public class RowDeleting : Behavior { }
    public class CellEditing : Behavior { public EditModeActions EditModeActions { get; } = new EditModeActions(); }

    public class RowAdding : Behavior
    {
        public AddNewRowAlignment Alignment { get; set; }
        public EditModeActions EditModeActions { get; } = new EditModeActions();
    }

    /// <summary>
    /// Only Count and Custom are defined here. The library's SummaryType also has kinds such as
    /// Sum, Average, Min and Max.
    /// </summary>
    public enum SummaryType { Count, Custom }

    public class Summary
    {
        public SummaryType SummaryType { get; set; }
        public string CustomSummaryName { get; set; }
        internal string Name => SummaryType == SummaryType.Custom ? CustomSummaryName : SummaryType.ToString();
    }

    public class SummaryList : List<Summary>
    {
        public void Add(SummaryType type) => Add(new Summary { SummaryType = type });
    }

    public class ColumnSummaryInfo
    {
        public string ColumnKey { get; set; }
        public SummaryList Summaries { get; } = new SummaryList();
    }

    public class ColumnSummaryInfoCollection : List<ColumnSummaryInfo>
    {
        public ColumnSummaryInfo this[string columnKey] => Find(info => info.ColumnKey == columnKey);
    }

    public class SummaryRowSetting
    {
        public string ColumnKey { get; set; }
        public string FormatString { get; set; }
    }

    public class SummaryRow : Behavior
    {
        public bool ShowSummariesButtons { get; set; }
        public string EmptyFooterText { get; set; }
        public string FormatString { get; set; } = "{0} = {1}";
        public ColumnSummaryInfoCollection ColumnSummaries { get; } = new ColumnSummaryInfoCollection();
        public List<SummaryRowSetting> ColumnSettings { get; } = new List<SummaryRowSetting>();
    }
}
