/*
 * Wraps a COM control as a designer-friendly component. The constructor fixes its ProgID and seeds
 * a name-keyed hashtable with defaults. Each public property reads or writes that hashtable under
 * a fixed key, converting between the public type and the stored form: 24-bit RGB or -1 for color,
 * an enum member name for quality, and "on" or "off" for sound. A separate CodeDom serializer
 * reuses the base control's serializer and reorders the generated assignments so that Movie and
 * then Playing come last.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using Selmelin.CFCOM;

namespace Selmelin.SWFCE
{
    [ToolboxItemFilter("NETCF", ToolboxItemFilterType.Require)]
    [DefaultProperty("Movie")]
    public class FlashPlayer : ComControl
    {
        #region Dynamic properties implementation
        /// <summary>
        /// Holds every property value by name. Getters cast the stored object, so each key they
        /// read must first be seeded in InitProperties; otherwise null comes back, and casting null
        /// to a value type throws.
        /// </summary>
        Hashtable properties = new Hashtable();

        private object GetProperty(string name)
        {
            return properties[name];
        }

        private void SetProperty(string name, object value)
        {
            properties[name] = value;
        }

        /// <summary>
        /// These seeds match the DefaultValue attributes on the properties, so the designer treats
        /// untouched properties as defaults and does not write them out. Note that quality is kept
        /// under the key Quality2, not Quality.
        /// </summary>
        private void InitProperties()
        {
            properties["AlignMode"] = (int)FlashAlignMode.Center;
            properties["BackgroundColor"] = (int)-1;
            properties["Base"] = "";
            properties["DeviceFont"] = false;
            properties["FlashVars"] = "";
            properties["Loop"] = true;
            properties["Menu"] = true;
            properties["Movie"] = "";
            properties["Playing"] = true;
            properties["Quality2"] = "High";
            properties["ScaleMode"] = (int)FlashScaleMode.ShowAll;
            properties["Sound"] = "on";
            properties["SWRemote"] = "";
        }
        #endregion

        #region Constructor
        public FlashPlayer()
        {
            // The ProgID override below hides ProgID from the property grid and from designer
            // serialization, so each instance takes its value from this line.
            ProgID = "ShockwaveFlash.ShockwaveFlash";

            InitProperties();
        }
        #endregion

        #region Properties
        [DefaultValue(FlashAlignMode.Center)]
        public FlashAlignMode AlignMode
        {
            get { return (FlashAlignMode)GetProperty("AlignMode"); }
            set { SetProperty("AlignMode", value); }
        }

        /// <summary>
        /// The component model finds this method by its Reset naming convention. It clears the
        /// color back to the -1 sentinel through the setter.
        /// </summary>
        private void ResetBackgroundColor()
        {
            BackgroundColor = Color.Empty;
        }

        //Return false if still unset
        private bool ShouldSerializeBackgroundColor()
        {
            return BackgroundColor != Color.Empty;
        }

        /// <summary>
        /// Stored as the low 24 bits of the RGB value, or as -1 for Color.Empty. The sentinel -1
        /// cannot clash with a real color, because masked values lie in 0..0xFFFFFF.
        /// </summary>
        public Color BackgroundColor        // The background color of the player.
        {
            get
            {
                int i = (int)GetProperty("BackgroundColor");
                if (i != -1)
                {
                    // Alpha is forced to opaque on read, so a stored 0xFF0000 reads back as
                    // 0xFFFF0000, which is opaque red.
                    return Color.FromArgb(unchecked((int)0xff000000) | (i & 0x00ffffff));
                }
                else
                {
                    return Color.Empty;
                }
            }
            set
            {
                // Alpha is dropped on store. For example, Color.FromArgb(128, 255, 0, 0) has
                // ToArgb 0x80FF0000 and is stored as 0xFF0000.
                int i = value.IsEmpty ? -1 : value.ToArgb() & 0x00ffffff;
                SetProperty("BackgroundColor", i);
            }
        }

        [DefaultValue("")]
        public string Base
        {
            get { return (string)GetProperty("Base"); }
            set { SetProperty("Base", value); }
        }

        [DefaultValue(false)]
        public bool DeviceFont
        {
            get { return (bool)GetProperty("DeviceFont"); }
            set { SetProperty("DeviceFont", value); }
        }

        [DefaultValue("")]
        public string FlashVars
        {
            get { return (string)GetProperty("FlashVars"); }
            set { SetProperty("FlashVars", value); }
        }

        [DefaultValue(true)]
        public bool Loop
        {
            get { return (bool)GetProperty("Loop"); }
            set { SetProperty("Loop", value); }
        }

        [DefaultValue(true)]
        public bool Menu
        {
            get { return (bool)GetProperty("Menu"); }
            set { SetProperty("Menu", value); }
        }

        [DefaultValue("")]
        public string Movie 
        {
            get { return (string)GetProperty("Movie"); }
            set { SetProperty("Movie", value); }
        }

        [DefaultValue(true)]
        public bool Playing
        {
            get { return (bool)GetProperty("Playing"); }
            set { SetProperty("Playing", value); }
        }

        /// <summary>
        /// Stored as the enum member's name rather than its number, so setting AutoLow stores the
        /// string "AutoLow".
        /// </summary>
        [DefaultValue(FlashQuality.High)]
        public FlashQuality Quality
        {
            get
            {
                object enumValue = null;
                string quality = (string)GetProperty("Quality2");

                // An enum's public static fields are its members. The loop compares their names
                // case-insensitively with the stored string and stops at the first match.
                FieldInfo[] fields = typeof(FlashQuality).GetFields(BindingFlags.Public | BindingFlags.Static);
                for (int i = 0, iLen = fields.Length; i < iLen && enumValue == null; i++)
                {
                    if (0 == String.Compare(quality, fields[i].Name, true))
                        enumValue = fields[i].GetValue(null);
                }

                //invalid name
                if (enumValue == null)
                {
                    // A null or unknown stored name falls back to High instead of throwing.
                    return FlashQuality.High;
                }

                return (FlashQuality)enumValue;
            }
            set
            {
                string sName = null;
                FieldInfo[] fi = typeof(FlashQuality).GetFields(BindingFlags.Public | BindingFlags.Static);
                FlashQuality fq = (FlashQuality)fi[0].GetValue(null);
                // Finds the member name whose value equals the input. For a value with no defined
                // member, such as (FlashQuality)7, sName stays null, so null is stored and the
                // getter later reads it as High.
                for (int i = 0, iLen = fi.Length; i < iLen && sName == null; i++)
                {
                    if (((FlashQuality)fi[i].GetValue(null)).Equals(value))
                        sName = fi[i].Name;
                }

                SetProperty("Quality2", sName);
            }
        }

        [DefaultValue(FlashScaleMode.ShowAll)]
        public FlashScaleMode ScaleMode
        {
            get { return (FlashScaleMode)GetProperty("ScaleMode"); }
            set { SetProperty("ScaleMode", value); }
        }

        [DefaultValue(true)]
        public bool Sound
        {
            // The comparison ignores case, so "ON" reads as true. Any other stored text, including
            // null, reads as false.
            get { return 0 == String.Compare((string)GetProperty("Sound"), "on", true); }
            set { SetProperty("Sound", (value) ? ("on") : ("off")); }
        }

        [DefaultValue("")]
        public string SWRemote
        {
            get { return (string)GetProperty("SWRemote"); }
            set { SetProperty("SWRemote", value); }
        }
        #endregion 
 
        #region Events
        [Browsable(true)] 
        public event FSCommandEventHandler FSCommand
        {
            add { }
            remove { }
        }

        [Browsable(true)]
        public event ProgressChangeEventHandler ProgressChange
        {
            add { }
            remove { }
        }
 
        [Browsable(true)]
        public event ReadyStateChangeEventHandler ReadyStateChange
        {
            add { }
            remove { }
        }

        /// <summary>
        /// Hidden from the property grid and from designer-generated code, so the designer never
        /// writes a ProgID and the constructor's value stands.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override string ProgID 
        {
            get { return base.ProgID; }
            set { base.ProgID = value; }
        }

        /// <summary>
        /// Hides the inherited event from the property grid but forwards add and remove to the base
        /// event, so handlers still attach there.
        /// </summary>
        [Browsable(false)]
        public new event ComEventHandler ComEvent
        {
            add { base.ComEvent += value; }
            remove { base.ComEvent -= value; }
        }
        #endregion
    }

    /// <summary>
    /// Produces designer code for FlashPlayer by delegating to the serializer registered for its
    /// base class, then reordering the resulting statements. Deserialization is passed straight
    /// through.
    /// </summary>
    internal class FlashPlayerSerializer : System.ComponentModel.Design.Serialization.CodeDomSerializer 
    {
        public override object Serialize(System.ComponentModel.Design.Serialization.IDesignerSerializationManager manager, object value)
        {
            //get normal behavior
            System.ComponentModel.Design.Serialization.CodeDomSerializer baseClassSerializer = (System.ComponentModel.Design.Serialization.CodeDomSerializer)manager.GetSerializer(typeof(FlashPlayer).BaseType, typeof(System.ComponentModel.Design.Serialization.CodeDomSerializer));
            // The base serializer writes assignments in its own order. The result is reordered
            // only when it is a statement collection.
            object codeObject = baseClassSerializer.Serialize(manager, value);
                
            //we need to move some settings to the end of the statement list:
            //first the movie, then play/stop.
            if (codeObject is System.CodeDom.CodeStatementCollection)
            {
                System.CodeDom.CodeStatement movieStatement = null;
                System.CodeDom.CodeStatement playingStatement = null;

                System.CodeDom.CodeStatementCollection statements = (System.CodeDom.CodeStatementCollection)codeObject;
                // Only assignments whose left side is a property reference named Movie or Playing
                // are picked. If either appears more than once, the last one found is used.
                foreach (System.CodeDom.CodeStatement statement in statements)
                {
                    if (statement is System.CodeDom.CodeAssignStatement)
                    {
                        System.CodeDom.CodeAssignStatement assign = (System.CodeDom.CodeAssignStatement)statement;
                        System.CodeDom.CodeExpression left = assign.Left;
                        if (left is System.CodeDom.CodePropertyReferenceExpression)
                        {
                            switch (((System.CodeDom.CodePropertyReferenceExpression)left).PropertyName)
                            {
                                case "Movie":
                                    movieStatement = statement;
                                    break;

                                case "Playing":
                                    playingStatement = statement;
                                    break;
                            }
                        }
                    }
                }
                // Remove followed by Add appends the statement at the end. Movie is moved first so
                // that Playing ends up after it: for example, [Movie, Loop, Playing, Base] becomes
                // [Loop, Base, Movie, Playing].
                if (movieStatement != null)
                {
                    statements.Remove(movieStatement);
                    statements.Add(movieStatement);
                }
                if (playingStatement != null)
                {
                    statements.Remove(playingStatement);
                    statements.Add(playingStatement);
                }
            }

            return codeObject;
        }

        public override object Deserialize(System.ComponentModel.Design.Serialization.IDesignerSerializationManager manager, object code)
        {
            // Reading code back needs no reordering, so the base class serializer handles it
            // unchanged.
            System.ComponentModel.Design.Serialization.CodeDomSerializer baseClassSerializer = (System.ComponentModel.Design.Serialization.CodeDomSerializer)manager.GetSerializer(typeof(FlashPlayer).BaseType, typeof(System.ComponentModel.Design.Serialization.CodeDomSerializer));
            return baseClassSerializer.Deserialize(manager, code);
        }
    }
}
