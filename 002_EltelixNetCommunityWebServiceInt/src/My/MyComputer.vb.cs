/*
 * Internal class deriving from the Visual Basic Computer object; its attributes mark it as
 * generated code and hide it from editor browsing.
 */
namespace Eltelix.NetCommunity.WebService.Interfaces.My {
    using System.Runtime.CompilerServices;
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "8.0.0.0")]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    internal class MyComputer : Microsoft.VisualBasic.Devices.Computer {
        
        /// <summary>
        /// The constructor only calls the base constructor, and DebuggerHidden keeps the debugger
        /// from stopping inside it.
        /// </summary>
        [global::System.Diagnostics.DebuggerHidden()]
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
        public MyComputer() : 
                base() {
        }
    }
}
