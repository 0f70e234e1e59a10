/*
 * Stores and retrieves contact records through one stored procedure per operation, following the
 * same pattern as the appointment data class. Each call opens its own connection from
 * General.CreateConnection, runs one command and disposes both before returning. Add and Update
 * pass eight descriptive fields, and Update also passes Id. The two reads turn each result row
 * into a Contacto and add it to an Agenda.Entidades.Contactos collection.
 */
using System;
using System.Data.SqlClient;
using Agenda.Entidades;

namespace Agenda.Datos
{
    public class Contactos
    {
        /// <summary>
        /// None of the eight fields is converted to DBNull, unlike the appointment outcome, so a
        /// null property goes through as a null parameter value rather than SQL NULL. The result is
        /// the first column of the first returned row as an int, or 0 when no row comes back.
        /// </summary>
        public int Add(Contacto item)
        {
            using (SqlConnection conn = General.CreateConnection())
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.CommandText = "ContactosAdd";
                    cmd.Parameters.AddWithValue("@Apellido", item.Apellido);
                    cmd.Parameters.AddWithValue("@Nombre", item.Nombre);
                    cmd.Parameters.AddWithValue("@Domicilio", item.Domicilio);
                    cmd.Parameters.AddWithValue("@Empresa", item.Empresa);
                    cmd.Parameters.AddWithValue("@Cargo", item.Cargo);
                    cmd.Parameters.AddWithValue("@Telefono", item.Telefono);
                    cmd.Parameters.AddWithValue("@TelefonoMovil", item.TelefonoMovil);
                    cmd.Parameters.AddWithValue("@Email", item.Email);
                    return Convert.ToInt32(cmd.ExecuteScalar());
                }
            }
        }

        /// <summary>
        /// Finds the row by item.Id and overwrites all eight fields with the values passed. The
        /// ExecuteNonQuery row count is ignored, so an unknown Id goes unnoticed here.
        /// </summary>
        public void Update(Contacto item)
        {
            using (SqlConnection conn = General.CreateConnection())
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.CommandText = "ContactosUpdate";
                    cmd.Parameters.AddWithValue("@Id", item.Id);
                    cmd.Parameters.AddWithValue("@Apellido", item.Apellido);
                    cmd.Parameters.AddWithValue("@Nombre", item.Nombre);
                    cmd.Parameters.AddWithValue("@Domicilio", item.Domicilio);
                    cmd.Parameters.AddWithValue("@Empresa", item.Empresa);
                    cmd.Parameters.AddWithValue("@Cargo", item.Cargo);
                    cmd.Parameters.AddWithValue("@Telefono", item.Telefono);
                    cmd.Parameters.AddWithValue("@TelefonoMovil", item.TelefonoMovil);
                    cmd.Parameters.AddWithValue("@Email", item.Email);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Deletes by id only. Like Update, it does not report whether a row was actually removed.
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
                    cmd.CommandText = "ContactosDelete";
                    cmd.Parameters.AddWithValue("@Id", Id);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Returns a collection instead of one Contacto. It is empty when no row matches, so
        /// callers must check the count before reading the first entry.
        /// </summary>
        public Agenda.Entidades.Contactos GetOne(int Id)
        {
            using (SqlConnection conn = General.CreateConnection())
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.CommandText = "ContactosGetOne";
                    cmd.Parameters.AddWithValue("@Id", Id);
                    Agenda.Entidades.Contactos _Contactos = new Agenda.Entidades.Contactos();
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Contacto _Contacto = new Contacto();
                            // Columns are looked up by name. Any NULL text column becomes an empty
                            // string through Convert.ToString, so the loaded Contacto never holds
                            // null in these fields.
                            _Contacto.Id = Convert.ToInt32(reader["Id"]);
                            _Contacto.Apellido = Convert.ToString(reader["Apellido"]);
                            _Contacto.Nombre = Convert.ToString(reader["Nombre"]);
                            _Contacto.Domicilio = Convert.ToString(reader["Domicilio"]);
                            _Contacto.Empresa = Convert.ToString(reader["Empresa"]);
                            _Contacto.Cargo = Convert.ToString(reader["Cargo"]);
                            _Contacto.Telefono = Convert.ToString(reader["Telefono"]);
                            _Contacto.TelefonoMovil = Convert.ToString(reader["TelefonoMovil"]);
                            _Contacto.Email = Convert.ToString(reader["Email"]);
                            _Contactos.Add(_Contacto);
                        }
                    }
                    return _Contactos;
                }
            }
        }

        /// <summary>
        /// Takes no filter. Every row ContactosGetAll returns is loaded into one collection, and
        /// the reader and connection stay open until the loop has read the last row.
        /// </summary>
        public Agenda.Entidades.Contactos GetAll()
        {
            using (SqlConnection conn = General.CreateConnection())
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.CommandText = "ContactosGetAll";
                    
                    Agenda.Entidades.Contactos _Contactos = new Agenda.Entidades.Contactos();
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Contacto _Contacto = new Contacto();
                            _Contacto.Id = Convert.ToInt32(reader["Id"]);
                            _Contacto.Apellido = Convert.ToString(reader["Apellido"]);
                            _Contacto.Nombre = Convert.ToString(reader["Nombre"]);
                            _Contacto.Domicilio = Convert.ToString(reader["Domicilio"]);
                            _Contacto.Empresa = Convert.ToString(reader["Empresa"]);
                            _Contacto.Cargo = Convert.ToString(reader["Cargo"]);
                            _Contacto.Telefono = Convert.ToString(reader["Telefono"]);
                            _Contacto.TelefonoMovil = Convert.ToString(reader["TelefonoMovil"]);
                            _Contacto.Email = Convert.ToString(reader["Email"]);
                            _Contactos.Add(_Contacto);
                        }
                    }
                    return _Contactos;
                }
            }
        }
    }

}
