/*
 * Base for view models that keep every property value in one Hashtable keyed by property name and
 * raise PropertyChanged only when a write changes the stored value. Subclass properties call
 * GetValue and SetValue with their own name string, which must match in both calls and be the name
 * bindings listen for.
 */
using System;
using System.Collections;
using System.ComponentModel;
using EvtaTro.ProTrader.Model.Interfaces;

namespace PTPresentation.ViewModels
{
    public abstract class ViewModel : INotifyPropertyChanged
    {

        /// <summary>
        /// Stores and notifies only when IsValueChanging reports a change; passing false stores
        /// without notifying.
        /// </summary>
        protected void SetValue(string name, object value, bool raisePropertyChanged)
        {
            if (IsValueChanging(name, value))
            {
                values[name] = value;

                if (raisePropertyChanged)
                {
                    OnPropertyChanged(name);
                }
            }
        }

        /// <summary>
        /// Counts as a change when the key is absent, either value is null, the new value is a
        /// reference type other than string (even the same instance), the values differ, or any
        /// exception is thrown; strings compare by text and value types by Equals, so an int 0
        /// against a stored ulong 0 counts as changed.
        /// </summary>
        private bool IsValueChanging(string name, object value)
        {
            bool IsValueChanging = true;

            try
            {
                string DebugLog = "SetValue [" + name + "] - ";
                System.Diagnostics.Debug.Print(DebugLog);

                string debugString = String.Empty;
                bool isEqual = false;

                if (!values.ContainsKey(name))
                {
                    IsValueChanging = true;
                    return IsValueChanging;
                }
                else if (value == null || values[name] == null)
                {
                    IsValueChanging = true;
                    return IsValueChanging;
                }

                System.Type t = value.GetType();

                if (t.IsPrimitive || t.IsValueType || t.ToString().Equals("System.String"))
                {
                    if (t.ToString().Equals("System.String"))
                    {
                        string newValue = value.ToString();
                        string oldValue = values[name].ToString();

                        isEqual = newValue.Equals(oldValue);
                    }
                    else
                    {
                        isEqual = value.Equals(values[name]);
                    }

                    if (isEqual)
                    {
                        IsValueChanging = false;
                    }
                    else
                    {
                        IsValueChanging = true;
                    }
                }
                else
                {
                    IsValueChanging = true;
                }

                
                if (System.Diagnostics.Debugger.IsAttached && !string.IsNullOrEmpty(debugString) && debugString.Length > 0)
                {
                    Models.Application.ApplicationModel.Logger.WriteToLog(debugString, LoggerConstants.LogLevel.Info);
                }
            }
            catch
            {
                IsValueChanging = true;
            }

            return IsValueChanging;
        }

        protected void SetValue(String name, object value)
        {
            SetValue(name, value, true);
        }

        /// <summary>
        /// Hashtable returns null for an absent key, so reference-type getters read null before the
        /// first set and value-type getters fail on their cast.
        /// </summary>
        protected object GetValue(String name)
        {
            return values[name];
        }

        protected void OnPropertyChanged(String name)
        {
            System.Diagnostics.Debug.Print("OnPropertyChanged[+ " + name + " + ]");

            // The local copy keeps the handler from becoming null between the check and the call.
            PropertyChangedEventHandler handler = PropertyChanged;

            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// The single store for all property values, read by GetValue and written by SetValue after
        /// IsValueChanging checks it.
        /// </summary>
        private Hashtable values = new Hashtable();
    }
}
