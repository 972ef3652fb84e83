namespace Eltelix.NetCommunity.WebService.Interfaces.My {
    using Microsoft.VisualBasic.ApplicationServices;
    using System.Runtime.CompilerServices;
    using Microsoft.VisualBasic.CompilerServices;
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "8.0.0.0")]
    internal class MyApplication : Microsoft.VisualBasic.ApplicationServices.ApplicationBase {
        
        public MyApplication() {
        }
    }
}
