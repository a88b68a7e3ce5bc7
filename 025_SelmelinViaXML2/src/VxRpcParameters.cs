/*
 * Wraps a parameter collection whose items can be reached by position or by name. Add, Remove,
 * Clear and Count forward to the base Invoke. Names and values are read and written through two
 * helper objects, Name and Value, whose indexers pass the position or name as the first argument.
 * The collection's own indexers just forward to Value, so params[0] and params.Value[0] end in the
 * same Invoke call.
 */
namespace Selmelin.ViaXML2
{
    using System;
    using Selmelin.CFCOM;

    public class VxRpcParameters : ComObject
    {
        /// <summary>
        /// Both are created in every constructor and never reassigned, so they are non-null once
        /// construction finishes. Each holds only a back-reference to this collection.
        /// </summary>
        public readonly NameProperty Name = null;
        public readonly ValueProperty Value = null;

        public VxRpcParameters() : 
            base("ViaXML2.VXRpcParameters")
        {
            this.Name = new NameProperty(this);
            this.Value = new ValueProperty(this);
        }

        public VxRpcParameters(IntPtr handle) : 
            base(handle)
        {
            this.Name = new NameProperty(this);
            this.Value = new ValueProperty(this);
        }

        static VxRpcParameters()
        {
            Wrappers.Initialize();
            return;
        }

        public void Add(object value)
        {
            this.Invoke("Add", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[] { value });
            return;
        }

        /// <summary>
        /// Sends the value first and the name second, matching this method's parameter order. The
        /// one-argument overload sends no name at all.
        /// </summary>
        public void Add(object value, string name)
        {
            this.Invoke("Add", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[] { value, name });
            return;
        }

        public void Clear()
        {
            this.Invoke("Clear", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            return;
        }

        /// <summary>
        /// Both Remove overloads send their argument unchanged, and the static type of index picks
        /// the overload. For example, "2" is sent as a string, not as position 2.
        /// </summary>
        public void Remove(int index)
        {
            this.Invoke("Remove", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[] { index });
            return;
        }

        public void Remove(string index)
        {
            this.Invoke("Remove", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[] { index });
            return;
        }

        public int Count
        {
            get
            {
                return (int) this.Invoke("Count", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[0]);
            }
        }

        /// <summary>
        /// Shorthand for Value[index], so reads and writes take the same path as the Value helper.
        /// </summary>
        public object this[int index]
        {
            get
            {
                return this.Value[index];
            }
            set
            {
                this.Value[index] = value;
            }
        }

        public object this[string index]
        {
            get
            {
                return this.Value[index];
            }
            set
            {
                this.Value[index] = value;
            }
        }

        /// <summary>
        /// Indexer-only helper that gives params.Name[i] syntax. It holds no state besides its
        /// owner, so every read and write goes to the wrapped object.
        /// </summary>
        public class NameProperty
        {
            private VxRpcParameters owner = null;

            internal NameProperty(VxRpcParameters owner)
            {
                this.owner = owner;
            }

            public string this[int index]
            {
                get
                {
                    return (string) this.owner.Invoke("Name", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[] { index });
                }
                set
                {
                    // A put sends the index first and the new name second, while a get sends only
                    // the index.
                    this.owner.Invoke("Name", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { index, value });
                    return;
                }
            }

            public string this[string index]
            {
                get
                {
                    return (string) this.owner.Invoke("Name", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[] { index });
                }
                set
                {
                    this.owner.Invoke("Name", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { index, value });
                    return;
                }
            }
        }

        public class ValueProperty
        {
            private VxRpcParameters owner = null;

            internal ValueProperty(VxRpcParameters owner)
            {
                this.owner = owner;
            }

            /// <summary>
            /// Returns whatever Invoke yields without any cast, so the caller receives the raw
            /// value object.
            /// </summary>
            public object this[int index]
            {
                get
                {
                    return this.owner.Invoke("Value", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[] { index });
                }
                set
                {
                    this.owner.Invoke("Value", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { index, value });
                    return;
                }
            }

            public object this[string index]
            {
                get
                {
                    return this.owner.Invoke("Value", InvokeFlags.Method | InvokeFlags.PropertyGet, new object[] { index });
                }
                set
                {
                    this.owner.Invoke("Value", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, new object[] { index, value });
                    return;
                }
            }
        }
    }
}
