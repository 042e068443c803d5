namespace DORTAVEL
{
    /// <summary>
    /// Handlers receive the path of the new background file. The delegate itself checks nothing.
    /// </summary>
    public delegate void ChangeBackgroundFile(string sFile);
}
