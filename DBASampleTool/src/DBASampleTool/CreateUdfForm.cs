/*
 * Extends the stored-procedure editor to produce a FUNCTION. It adds a Returns combo box and
 * builds a header from the parameter list followed by a RETURNS clause with the chosen type.
 */
using System;
using System.Windows.Forms;
using VistaDB;

namespace DBASampleTool
{
    /// <summary>
    /// Creates or alters a user-defined function (child window): the procedure editor with a
    /// return type (a data type, or TABLE)
    /// </summary>
    public class CreateUdfForm : CreateStoredProcForm
    {
        private ComboBox comboReturnType;

        public CreateUdfForm(StoredProcApiDelegate storedProcApi, CloseChildFormDelegate closeForm, bool alter, string name)
            : base(storedProcApi, closeForm, alter, name)
        {
            Text = alter ? "Alter Function " + name : "Create Function";
        }

        protected override void AddFields()
        {
            // Lists every VistaDBType except Unknown, then TABLE, and starts on Int. The box stays
            // editable, so a typed type name is used as it stands.
            comboReturnType = AddRow("Returns:", new ComboBox(), 22);
            foreach (VistaDBType type in Enum.GetValues(typeof(VistaDBType)))
                if (type != VistaDBType.Unknown)
                    comboReturnType.Items.Add(type.ToString());
            comboReturnType.Items.Add("TABLE");
            comboReturnType.Text = VistaDBType.Int.ToString();
        }

        protected override string Kind { get { return "FUNCTION"; } }

        protected override string Header()
        {
            // The return type is trimmed first. If ParameterList gives "@a Int" and the return
            // type is Int, this yields "(@a Int)", a new line, "RETURNS Int" and a new line.
            return "(" + ParameterList() + ")" + Environment.NewLine + "RETURNS " + comboReturnType.Text.Trim() + Environment.NewLine;
        }

        public void SetReturnType(string returnType)
        {
            comboReturnType.Text = returnType.Trim();
        }

        public void SetReturnType(VistaDBType returnType)
        {
            comboReturnType.Text = returnType.ToString();
        }
    }
}
