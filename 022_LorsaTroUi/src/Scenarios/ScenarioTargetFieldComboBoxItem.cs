namespace LorsaTro.Ui.Scenarios;

/// <summary>
/// Item for ListComboBox_FieldName
/// </summary>
/// <param name="caption"></param>
/// <param name="mnemonic"></param>
public struct ScenarioTargetFieldComboBoxItem(string caption, string mnemonic)
{
    /// <summary>
    /// Item text
    /// </summary>
    public readonly string Caption = caption;

    /// <summary>
    /// Field Mnemonic 
    /// </summary>
    public readonly string Mnemonic = mnemonic;

    /// <summary>
    /// Representation in ComboBox
    /// </summary>
    /// <returns>combo text representation</returns>
    public override string ToString() => $"{Caption} [{Mnemonic}]";
}
