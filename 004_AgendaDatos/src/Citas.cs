/*
 * Reads and writes appointment records through stored procedures, one procedure per operation.
 * Each method opens its own connection from General.CreateConnection, runs a single command and
 * disposes both before returning, so calls share no connection or transaction and need no
 * particular order. The write methods send the Cita fields as parameters. The read methods turn
 * each result row into a new Cita, using the same column conversions everywhere, and gather the
 * rows into an Agenda.Entidades.Citas collection.
 */
using System;
using System.Data.SqlClient;
using Agenda.Entidades;

namespace Agenda.Datos
{
    public class Citas
    {
        /// <summary>
        /// Sends the appointment's fields to CitasAdd and returns the first column of the first row
        /// the procedure yields, converted by Convert.ToInt32. If the procedure returns no row,
        /// ExecuteScalar gives null and the result is 0. A NULL value throws InvalidCastException.
        /// </summary>
        public int Add(Cita item)
        {
            using (SqlConnection conn = General.CreateConnection())
            {
                // The connection has to be open before the command runs. The using blocks close it
                // even when the command throws.
                conn.Open();
                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.CommandText = "CitasAdd";
                    // AddWithValue infers the SQL type from the value; a null string property
                    // leaves the parameter without a value, so the procedure call fails unless the
                    // field is set. An outcome not yet recorded is sent as DBNull.
                    cmd.Parameters.AddWithValue("@IdContacto", item.IdContacto);
                    cmd.Parameters.AddWithValue("@Tema", item.Tema);
                    cmd.Parameters.AddWithValue("@Fecha", item.Fecha);
                    cmd.Parameters.AddWithValue("@Estado", item.Estado);
                    cmd.Parameters.AddWithValue("@ResultadoReunion", (object)item.ResultadoReunion ?? DBNull.Value);
                    return Convert.ToInt32(cmd.ExecuteScalar());
                }
            }
        }

        /// <summary>
        /// Sends every field to CitasUpdate, with Id choosing the row. The affected-row count from
        /// ExecuteNonQuery is discarded, so an Id that matches no row raises no error here.
        /// </summary>
        public void Update(Cita item)
        {
            using (SqlConnection conn = General.CreateConnection())
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.CommandText = "CitasUpdate";
                    cmd.Parameters.AddWithValue("@Id", item.Id);
                    cmd.Parameters.AddWithValue("@IdContacto", item.IdContacto);
                    cmd.Parameters.AddWithValue("@Tema", item.Tema);
                    cmd.Parameters.AddWithValue("@Fecha", item.Fecha);
                    cmd.Parameters.AddWithValue("@Estado", item.Estado);
                    cmd.Parameters.AddWithValue("@ResultadoReunion", (object)item.ResultadoReunion ?? DBNull.Value);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Runs CitasDelete with only the id. Like Update, it ignores how many rows were affected.
        /// </summary>
        public void Delete(int Id)
        {
            using (SqlConnection conn = General.CreateConnection())
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.CommandText = "CitasDelete";
                    cmd.Parameters.AddWithValue("@Id", Id);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Returns a collection rather than a single Cita. It is empty when CitasGetOne yields no
        /// row and holds one entry per row otherwise, so callers must check the count before taking
        /// the first item.
        /// </summary>
        public Agenda.Entidades.Citas GetOne(int Id)
        {
            using (SqlConnection conn = General.CreateConnection())
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.CommandText = "CitasGetOne";
                    cmd.Parameters.AddWithValue("@Id", Id);
                    Agenda.Entidades.Citas _Citas = new Agenda.Entidades.Citas();
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        // Columns are read by name, so if the procedure renames or drops one, the
                        // reader indexer throws IndexOutOfRangeException.
                        while (reader.Read())
                        {
                            Cita _Cita = new Cita();
                            _Cita.Id = Convert.ToInt32(reader["Id"]);
                            _Cita.IdContacto = Convert.ToInt32(reader["IdContacto"]);
                            _Cita.Tema = Convert.ToString(reader["Tema"]);
                            // Convert.ToDateTime throws InvalidCastException on a NULL Fecha, and
                            // Convert.ToInt32 does the same for NULL integer columns.
                            _Cita.Fecha = Convert.ToDateTime(reader["Fecha"]);
                            // The stored integer is cast to EstadoCita without checking that it is
                            // defined. A stored 7 with no matching member still loads as
                            // (EstadoCita)7.
                            _Cita.Estado = (Cita.EstadoCita)(Convert.ToInt32(reader["Estado"]));
                            // A NULL outcome comes back as an empty string, not null, because
                            // Convert.ToString turns DBNull into String.Empty. Saving that Cita
                            // again therefore sends an empty string instead of DBNull.
                            _Cita.ResultadoReunion = Convert.ToString(reader["ResultadoReunion"]);
                            _Citas.Add(_Cita);
                        }
                    }
                    return _Citas;
                }
            }
        }

        /// <summary>
        /// Lists what CitasGetAll returns for one contact id, mapping each row exactly as GetOne
        /// does. An empty collection means no rows.
        /// </summary>
        public Agenda.Entidades.Citas GetAll(int IdContacto)
        {
            using (SqlConnection conn = General.CreateConnection())
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.CommandText = "CitasGetAll";
                    cmd.Parameters.AddWithValue("@IdContacto", IdContacto);
                    
                    Agenda.Entidades.Citas _Citas = new Agenda.Entidades.Citas();
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Cita _Cita = new Cita();
                            _Cita.Id = Convert.ToInt32(reader["Id"]);
                            _Cita.IdContacto = Convert.ToInt32(reader["IdContacto"]);
                            _Cita.Tema = Convert.ToString(reader["Tema"]);
                            _Cita.Fecha = Convert.ToDateTime(reader["Fecha"]);
                            _Cita.Estado = (Cita.EstadoCita)(Convert.ToInt32(reader["Estado"]));
                            _Cita.ResultadoReunion = Convert.ToString(reader["ResultadoReunion"]);
                            _Citas.Add(_Cita);
                        }
                    }
                    return _Citas;
                }
            }
        }

        /// <summary>
        /// Uses the same mapping as the other reads, but the rows come from CitasGetAllByFechas.
        /// The two dates are passed unchanged and nothing is filtered on this side.
        /// </summary>
        public Agenda.Entidades.Citas GetAll(int IdContacto, DateTime FechaInicial, DateTime FechaFinal)
        {
            using (SqlConnection conn = General.CreateConnection())
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.CommandText = "CitasGetAllByFechas";
                    cmd.Parameters.AddWithValue("@IdContacto", IdContacto);
                    // AddWithValue types a DateTime parameter as SQL datetime, so a date before
                    // 1753 makes the command fail when it executes.
                    cmd.Parameters.AddWithValue("@FechaDesde", FechaInicial);
                    cmd.Parameters.AddWithValue("@FechaHasta", FechaFinal);
                    
                    Agenda.Entidades.Citas _Citas = new Agenda.Entidades.Citas();
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Cita _Cita = new Cita();
                            _Cita.Id = Convert.ToInt32(reader["Id"]);
                            _Cita.IdContacto = Convert.ToInt32(reader["IdContacto"]);
                            _Cita.Tema = Convert.ToString(reader["Tema"]);
                            _Cita.Fecha = Convert.ToDateTime(reader["Fecha"]);
                            _Cita.Estado = (Cita.EstadoCita)(Convert.ToInt32(reader["Estado"]));
                            _Cita.ResultadoReunion = Convert.ToString(reader["ResultadoReunion"]);
                            _Citas.Add(_Cita);
                        }
                    }
                    return _Citas;
                }
            }
        }
    }
}
