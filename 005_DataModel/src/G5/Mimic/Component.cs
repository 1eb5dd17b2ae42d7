/*
 * A mimic display element placed at X/Y that shows either one fixed codepoint or one codepoint
 * chosen from a state table by a state index. Assigning a Parameter subscribes the component to
 * that parameter's device and user value change events, and each change raises PropertyChanged for
 * a fixed set of bound properties. UpdateParameterState goes the other way and writes Enabled into
 * the parameter as "0" or "1". The CurrentCodepoint setter maps a codepoint back to its state
 * index, and Matches compares state tables to find equivalent components.
 */
using VelraBex.Infrastructure.Enums;
using System;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;

namespace DataModel.G5.Mimic
{
    public class Component : INotifyPropertyChanged
    {
        public static readonly int DEFAULT_STATE_COUNT = 4;

        /// <summary>
        /// Returned by CurrentCodepoint when the stored state index falls outside the state table.
        /// </summary>
        public static readonly int CODEPOINT_FOR_UNKNOWN = 63;

        protected MimicDisplay m_Display = null;
        protected ValueBinder m_Binder = null;
        protected Parameter m_Parameter = null;
        protected int m_State = 0;
        protected int[] m_States;
        protected MimicObject m_OwnerObject;
        private bool _isRecreated = false;

        #region properties
        /// <summary>
        /// Starts at -1, and IsRecreated can report true only while it is still -1.
        /// </summary>
        public int ObjectIndex { get; set; } = -1;

        public Component()
        {
        }

        public Component(int x, int y, int staticCodepoint)
        {
            X = x;
            Y = y;
            StaticCodepoint = staticCodepoint;
        }

        /// <summary>
        /// The states array is stored by reference, not copied, so later changes to the caller's
        /// array show through this component.
        /// </summary>
        public Component(bool necessary, int x, int y, int staticCodepoint, int[] states, int assocX = 2, int assocY = 0)
        {
            Necessary = necessary;
            X = x;
            Y = y;
            StaticCodepoint = staticCodepoint;
            States = states;
            AssocX = assocX;
            AssocY = assocY;
        }

        /// <summary>
        /// Shares the same States array, Binder and Parameter instances as the source. Setting
        /// Parameter here subscribes this copy to that parameter's events as well. State,
        /// ObjectIndex, IsButton, Description and MimicDisplay are not copied, so State starts at
        /// 0.
        /// </summary>
        public Component(Component comp)
        {
            Necessary = comp.Necessary;
            X = comp.X;
            Y = comp.Y;
            StaticCodepoint = comp.StaticCodepoint;
            States = comp.m_States;
            AssocX = comp.AssocX;
            AssocY = comp.AssocY;
            Binder = comp.Binder;
            Parameter = comp.Parameter;
            Enabled = comp.Enabled;
            OwnerObject = comp.OwnerObject;
        }

        public MimicDisplay MimicDisplay
        {
            get => m_Display;
            set => m_Display = value;
        }

        public ValueBinder Binder
        {
            get => m_Binder;
            set => m_Binder = value;
        }

        public Parameter Parameter
        {
            get
            {
                return m_Parameter;
            }

            set
            {
                m_Parameter = value;
                if (m_Parameter != null)
                {
                    // Detaching before attaching keeps a parameter that is assigned again from
                    // calling this component's handler twice.
                    CleanUpParameter();

                    m_Parameter.OnDeviceValueChanged += Parameter_OnValueChanged;
                    m_Parameter.OnUserValueChanged += Parameter_OnValueChanged;
                }
            }
        }

        public bool IsButton { get; set; }

        public bool ValueDiffers
        {
            get
            {
                // Requires a Parameter to be set, and only checks value index 0.
                return m_Parameter.ValueDiffers(0);
            }
        }

        public bool IsEnabled
        {
            get
            {
                return m_Parameter.CanBeWritten;
            }
        }

        private string EnabledStringValue
        {
            get
            {
                if (Enabled == false)
                    return "0";

                return "1";
            }
        }

        /// <summary>
        /// CurrentCodepoint is copied last and goes through this component's own setter. For
        /// example, if the other component shows 30 and this table is {10,20,30}, State becomes 2
        /// here. If the codepoint is not in this table, State becomes 0.
        /// </summary>
        public void CopyDataConfiguration(Component other)
        {
            Binder = other.Binder;
            Parameter = other.Parameter;
            ObjectIndex = other.ObjectIndex;
            IsButton = other.IsButton;
            Enabled = other.Enabled;
            CurrentCodepoint = other.CurrentCodepoint;
        }

        public void UpdateParameterState()
        {
            if (m_Parameter == null)
                return;

            // Enabled becomes the user value at index 0, then bound views are told to refresh.
            m_Parameter.SetUserValue(0, EnabledStringValue);
            NotifyAllProperties();
        }

        private void Parameter_OnValueChanged(Parameter parameter, int index, string value)
        {
            NotifyAllProperties();
        }

        public bool Enabled { get; set; }

        public bool Necessary { get; set; }

        /// <summary>
        /// A StaticCodepoint of 0 means the component draws from its state table instead.
        /// </summary>
        public bool IsStatic
        {
            get
            {
                return StaticCodepoint != 0;
            }
        }

        public bool IsRecreated
        {
            get { return _isRecreated && ObjectIndex == -1; }
            set => _isRecreated = value;
        }

        public bool IsMapped { get; set; }

        /// <summary>
        /// Only the state tables are compared, element by element and in order. Position and
        /// StaticCodepoint are ignored.
        /// </summary>
        public bool Matches(Component other)
        {
            if (m_States.Length != other.m_States.Length)
                return false;

            return m_States.SequenceEqual(other.m_States);
        }

        public bool MatchesAndPosition(Component other)
        {
            return Matches(other) && X == other.X && Y == other.Y;
        }

        public string Description { get; set; }

        public int X { get; set; }

        public int Y { get; set; }

        public int AssocX { get; set; }

        public int AssocY { get; set; }

        public int StaticCodepoint { get; set; }

        public int State
        {
            get
            {
                return m_State;
            }

            set
            {
                m_State = value;
            }
        }

        /// <summary>
        /// With states {10,20,30,40} and State 2 this returns 30. With State 5 it logs a warning
        /// and returns CODEPOINT_FOR_UNKNOWN.
        /// </summary>
        public int CurrentCodepoint
        {
            get
            {
                if (IsStatic)
                    return StaticCodepoint;

                if (m_State < 0 || m_State >= m_States.Length) // Should never get here
                {
                    VelraBex.Common.EPLogger.Current.Warn(LogPrefix.OFF, "Component.CurrentCodepoint  E 232");
                    return CODEPOINT_FOR_UNKNOWN;
                }

                return m_States[m_State];
            }

            // Reverse lookup: for states {10,20,30}, setting 30 gives State 2, and setting 99
            // gives State 0. With duplicate codepoints the first index wins. This setter raises no
            // PropertyChanged.
            set
            {
                if (IsStatic)
                {
                    StaticCodepoint = value;
                    return;
                }

                // A missing display counts as not ignoring state, and in ignore mode the value is
                // discarded.
                if (m_Display?.IgnoreStateMode ?? false)
                {
                    m_State = 0;
                    return;
                }

                for (var i = 0; i < m_States.Length; i++)
                {
                    if (m_States[i] == value)
                    {
                        m_State = i;
                        return;
                    }
                }
                m_State = 0;
            }
        }

        public int[] States
        {
            get => m_States;
            set => m_States = value;
        }

        /// <summary>
        /// The caller must pass an index inside States, because unlike CurrentCodepoint there is no
        /// fallback here.
        /// </summary>
        public int GetCodepointForState(int state)
        {
            if (IsStatic)
                return StaticCodepoint;

            return m_States[state];
        }

        public MimicObject OwnerObject
        {
            get
            {
                return m_OwnerObject;
            }

            set
            {
                m_OwnerObject = value;
            }
        }

        #endregion

        /// <summary>
        /// For example, states {10,20,30} at (5,7) give "10/20/30 @ (5, 7)".
        /// </summary>
        public override string ToString()
        {
            string text = CodepointsToString();
            text += " @ (" + X + ", " + Y + ")";
            return text;
        }

        public string CodepointsToString()
        {
            var text = "";
            if (IsStatic)
                text += StaticCodepoint;
            else
            {
                for (var i = 0; i < m_States.Length; i++)
                {
                    text += m_States[i];
                    if (i + 1 < m_States.Length)
                        text += "/";
                }
            }

            return text;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Only these four names are announced, so bindings to X, Y, State or CurrentCodepoint are
        /// not refreshed by parameter changes.
        /// </summary>
        public void NotifyAllProperties()
        {
            NotifyPropertyChanged(nameof(ValueDiffers));
            NotifyPropertyChanged(nameof(IsButton));
            NotifyPropertyChanged(nameof(IsEnabled));
            NotifyPropertyChanged(nameof(Enabled));
        }

        /// <summary>
        /// When a property calls this with no argument, the compiler fills name with that
        /// property's name.
        /// </summary>
        protected void NotifyPropertyChanged([CallerMemberName] string name = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(name));
            }
        }

        /// <summary>
        /// Detaches from the parameter currently held but leaves it assigned, and derived classes
        /// may extend this cleanup.
        /// </summary>
        public virtual void CleanUpParameter()
        {
            if (m_Parameter != null)
            {
                m_Parameter.OnDeviceValueChanged -= Parameter_OnValueChanged;
                m_Parameter.OnUserValueChanged -= Parameter_OnValueChanged;
            }
        }
    }
}
