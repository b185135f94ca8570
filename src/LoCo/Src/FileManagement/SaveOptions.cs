namespace LoCo.Src.FileManagement
{
    /// <summary>
    /// Base of the settings of one save format. MainForm builds its save filter from a list of
    /// them, and the save class of the format casts it back to its own type.
    /// </summary>
    abstract class SaveOptions
    {
    }
}
