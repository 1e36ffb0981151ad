namespace DbSetup
{
    /// <summary>
    /// A batch's configuration. ProgramView declares one while it reads a program and uses no member of it.
    /// </summary>
    public class BatchCfg
    {
    }
}
