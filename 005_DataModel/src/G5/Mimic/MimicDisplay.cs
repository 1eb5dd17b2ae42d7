using System;
using System.Collections.Generic;
using System.Linq;
using VelraBex.Common;
using VelraBex.Infrastructure;
using VelraBex.Infrastructure.Enums;

namespace DataModel.G5.Mimic;

/// <summary>
/// Holds the actual mimic display, it's components, measurement definitions and some font properties the mimic uses.
/// </summary>
public class MimicDisplay : IDataObject
{
    private int height;
    /// <summary>
    /// Decides at construction whether object states are ignored, based on the device's auto
    /// read/write state.
    /// </summary>
    public MimicDisplay(Device g5device)
    {
        CheckAndChangeStaticDynamicMode(g5device);
    }

    public List<Component> Buttons { get; set; } = [];

    /// <summary>
    /// Represents the parameter the defines the pattern of the mimic's breaker.
    /// </summary>
    public Parameter ButtonStates { get; set; }

    public int DotCodepoint { get; set; }

    /// <summary>
    /// List of components that need to be dynamically updated during drawing event.
    /// </summary>
    public Component[] DynamicComponents { get; set; }
    public ValueBinder[] DynCompBinders { get; set; }
    public Parameter[] DynCompParameters { get; set; }
    public List<Component> PredictedDynamicComponents { get; set; } = [];

    /// <summary>
    /// Glyph array needed for this display
    /// </summary>
    public MimicFont Font { get; set; } = new();

    public bool HasUnmappedObjects
    {
        get { return Objects.Any(x => !x.IsMapped); }
    }

    public int Height
    {
        get { return height; }
        set
        {
            // Each measurement row is 8 pixels high after reserving 16 pixels; for example, a
            // height of 64 gives (64-16)/8 = 6 rows.
            VisibleMeasurements = (value - 16) / 8;
            height = value;
        }
    }

    public int[] HorizLineCodepoints { get; set; }

    /// <summary>
    /// Separates the final calculated measurement value from it's declaration, as well as the actual measurements
    /// themselves
    /// </summary>
    public Parameter MeasurementValues { get; set; }

    public List<ValueBinder> Measurements { get; set; } = new();
    public List<int>         MeasurementLocations { get; set; } = new();

    public Parameter[] ObjectNames { get; set; }

    /// <summary>
    /// states of the objects on mimic; control/obj1, status/obj2
    /// </summary>
    public Parameter ObjectStates { get; set; }

    public List<MimicObject> Objects { get; set; } = new();

    public MimicObject OnOffButton { get; set; }

    public List<MimicObject> Palette { get; set; } = new();
    public Parameter[] PollParameters { get; set; }

    public MimicObject RemLocButton { get; set; }

    /// <summary>
    /// Active sublocation (numeric) bound to sublocation object
    /// </summary>
    public ValueBinder Sublocation { get; set; }

    public List<Component> StaticComponents { get; set; } = [];

    /// <summary>
    /// Horizontal margin between measurements;
    /// </summary>
    public int HorizontalMargin { get; set; }

    /// <summary>
    /// List of component's labels
    /// </summary>
    public List<List<Component>> TextStrings { get; set; } = [];

    public int[] VertLineCodepoints { get; set; }

    public int VisibleMeasurements { get; set; }
    public int Width { get; set; }
    public int TitleHeight { get; set; }

    public bool P5Mode { get; set; }

    public LocalPanelType LocalPanelType { get; set; }

    public void DataLoaded()
    {
        OnDataLoaded?.Invoke(this);
    }
    
    public bool  IgnoreStateMode { get; private set; }

    public event Action<object> OnDataLoaded;

    public void SetStaticDynamicMode(bool isStaticMode)
    {
        IgnoreStateMode = isStaticMode;
    }

    private void CheckAndChangeStaticDynamicMode(Device g5device)
    {
        bool autoReadEnabled, autoWriteEnabled, stateModeRegisterCompatible;
        // Static mode applies when the device is disconnected, when the state query returns
        // nonzero, or when both auto read and auto write are off.
        stateModeRegisterCompatible = g5device.IsConnected()
                                   && g5device.Driver.GetAutoReadWriteState(out autoReadEnabled, out autoWriteEnabled) == 0
                                   && (autoReadEnabled | autoWriteEnabled);

        SetStaticDynamicMode(!stateModeRegisterCompatible);
    }
}
