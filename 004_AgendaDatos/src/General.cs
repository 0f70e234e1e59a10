/*
 * Builds a SqlConnection from the configuration value stored under DefaultCnnString and returns it
 * unopened for callers to open and dispose. Clearing the local variable in finally does not affect
 * the returned object.
 */
using System.Data.SqlClient;
using Agenda.Configuracion;

namespace Agenda.Datos
{
    internal static class General
    {
        private const string consKeyDefaultCnnString = "DefaultCnnString";

        public static SqlConnection CreateConnection()
        {
            SqlConnection cnn = new SqlConnection();

            try {
                cnn.ConnectionString = ConfigManager.GetValue(consKeyDefaultCnnString);
                return cnn;
            } finally {
                cnn = null;
            }
        }
    }
}
