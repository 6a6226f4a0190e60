// Stand-in for the embedded database engine's data adapter (VistaDB.Provider.VistaDBDataAdapter):
// System.Data's DbDataAdapter does the filling and updating through the commands below.
using System.Data.Common;

namespace VistaDB.Provider
{
    public partial class VistaDBDataAdapter : DbDataAdapter
    {
        public VistaDBDataAdapter() { }

        public VistaDBDataAdapter(VistaDBCommand selectCommand)
        {
            SelectCommand = selectCommand;
        }

        public new VistaDBCommand SelectCommand
        {
            get { return (VistaDBCommand)base.SelectCommand; }
            set { base.SelectCommand = value; }
        }

        public new VistaDBCommand InsertCommand
        {
            get { return (VistaDBCommand)base.InsertCommand; }
            set { base.InsertCommand = value; }
        }

        public new VistaDBCommand UpdateCommand
        {
            get { return (VistaDBCommand)base.UpdateCommand; }
            set { base.UpdateCommand = value; }
        }

        public new VistaDBCommand DeleteCommand
        {
            get { return (VistaDBCommand)base.DeleteCommand; }
            set { base.DeleteCommand = value; }
        }
    }
}
