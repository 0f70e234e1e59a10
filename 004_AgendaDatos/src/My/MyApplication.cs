/*
 * Empty subclass of the Visual Basic ApplicationBase, hidden from editor completion lists, that
 * adds no members of its own.
 */
namespace Agenda.Datos.My
{
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    [global::System.CodeDom.Compiler.GeneratedCode("MyTemplate", "8.0.0.0")]
    internal class MyApplication : Microsoft.VisualBasic.ApplicationServices.ApplicationBase
    {
        [global::System.Diagnostics.DebuggerNonUserCode]
        public MyApplication()
        {
        }
    }
}
