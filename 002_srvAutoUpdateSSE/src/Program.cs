namespace srvAutoUpdateSSE
{
    static class Program
    {
        /// <summary>
        /// Ponto de entrada principal para o aplicativo.
        /// </summary>
        static void Main()
        {
            System.ServiceProcess.ServiceBase.Run(new Service1() );
        }
    }
}
