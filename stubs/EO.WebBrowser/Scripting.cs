// Plain stand-in for the embedded browser library: it renders nothing and runs no JavaScript.
// Types that pass values between the (absent) page and .NET code.
using System.Collections.Generic;

namespace EO.WebBrowser
{
    /// <summary>Handler of a function the page calls by name (see WebView.RegisterJSExtensionFunction).</summary>
    public delegate void JSExtInvokeHandler(object sender, JSExtInvokeArgs e);

    public class JSExtInvokeArgs : System.EventArgs
    {
        internal JSExtInvokeArgs(string functionName, object[] arguments)
        {
            FunctionName = functionName; Arguments = arguments;
        }

        public string FunctionName { get; }
        public object[] Arguments { get; }

        /// <summary>The value handed back to the caller.</summary>
        public object ReturnValue { get; set; }
    }

    /// <summary>A JavaScript object: named properties kept in a dictionary. A missing name reads as null.</summary>
    public class JSObject
    {
        private readonly Dictionary<string, object> m_properties = new Dictionary<string, object>();

        public JSObject() { }

        public object this[string name]
        {
            get { object value; return m_properties.TryGetValue(name, out value) ? value : null; }
            set { m_properties[name] = value; }
        }
    }

    public delegate void ScriptCallDoneHandler(object sender, ScriptCallDoneEventArgs e);

    public class ScriptCallDoneEventArgs : System.EventArgs
    {
        internal ScriptCallDoneEventArgs() { }
    }

    /// <summary>A named script with a handler called once it is done (see WebView.QueueScriptCall).</summary>
    public class ScriptCall
    {
        internal readonly string Name;
        internal readonly string Script;
        internal readonly ScriptCallDoneHandler Done;

        public ScriptCall(string name, string script, ScriptCallDoneHandler done)
        {
            Name = name; Script = script; Done = done;
        }
    }
}
