/*
 * Describes a stored formula by its code, description, formula text and an integer type.
 */
using System.ComponentModel;

namespace bdFactu.db;

public partial class formulas: INotifyPropertyChanged
{
    public int idFormula { get; set; }

    public string Codigo { get; set; } = null!;

    public string Descripcion { get; set; } = null!;

    public string Formula { get; set; } = null!;

    public int Tipo { get; set; }
    
    /// <summary>
    /// The explicit values fix each member's number no matter what order the members are declared
    /// in.
    /// </summary>
    public enum TipoFormulaEnum
    {
        CÁLCULO_POR_PRODUCTO=0,
        CÁLCULO_POR_BLOQUE=1,
    };
}
