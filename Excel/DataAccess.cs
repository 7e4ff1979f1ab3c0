/*
 * Static helper for running SQL against Oracle through System.Data.OracleClient. getdb must run
 * first: it loads the data source and password from DIS.INI into static fields, which
 * GetConnection then combines with a fixed user into a connection string. Each query or command
 * helper opens a new connection per call and closes it when done, except getrd, which hands the
 * reader to the caller. Most helpers log execution errors through LogWriter and do not rethrow
 * them, so callers see only an empty or default result. Several helpers run a second statement
 * only when the first affects or returns nothing.
 */
using System;
using System.Data.OracleClient;
using System.Data;
using System.Windows.Forms;
using System.IO;
using Excel.Logs;

namespace Excel
{
   public class DataAccess
    {
       /// <summary>
       /// Holds the connection most recently opened by GetConnection; each call replaces it.
       /// </summary>
       private static OracleConnection conn = null;
       private static object ob;
       public static string SqlDatabase;
       public static string SqlUser;
       public static string SqlPassword;
       public static string Segment;
       public static DateTime TradeDate;
       public static string Company;
       public static string dis;

       /// <summary>
       /// Reads the first line of DIS.INI, decrypts it with lic.licence.Decrypt and splits the
       /// result on commas: part 0 becomes SqlDatabase and part 1 becomes SqlPassword. If the file
       /// is missing, only a message box is shown, and both fields keep their earlier values, or
       /// null if they were never set.
       /// </summary>
       public static void getdb()
       {
           if (System.IO.File.Exists("DIS.INI") == true)
           {
               var lines = System.IO.File.ReadAllLines("DIS.INI");

               string dy = lic.licence.Decrypt(lines[0]);
               string[] dx = dy.Split(',');

               SqlDatabase = dx[0].ToString();
               SqlPassword = dx[1].ToString();
           }
           else
           {
               MessageBox.Show("DIS.INI NOT FOUND");
           }
       }

       /// <summary>
       /// Returns an open connection, or null if Open returns without reaching the Open state. An
       /// open failure is logged and then rethrown. In most helpers this call happens before their
       /// try block, so a connection failure reaches the caller instead of being logged and
       /// swallowed.
       /// </summary>
       public static OracleConnection GetConnection()
       {
           SqlUser = "sysadm";
           string conString = "User ID=" + SqlUser + ";" + "Data Source=" + SqlDatabase + ";" + "Persist Security Info=False;" + "Password=" + SqlPassword;
            
         try
            {
                conn = new OracleConnection(conString);
               conn.Open();

               if (conn.State != ConnectionState.Open)
                   conn = null;
            }
            
            catch (Exception ex)
            {
                LogWriter.WriteLog(ex);
                throw;
            }
            return conn;
        }

       public static void Excutecomd(string cm)
       {
           cm.Replace(";", "");
           OracleCommand cmd1 = new OracleCommand(cm, GetConnection());
           try
           {
               cmd1.ExecuteNonQuery();
           }
           catch(Exception ex)
           {
               LogWriter.WriteLog(ex);
           }
           finally
           {
               cmd1.Connection.Close();
           }
       }

       /// <summary>
       /// Runs cm, and runs cm1 on a new connection only when cm affects zero rows. For example, an
       /// UPDATE that matches no row falls through to an INSERT given as cm1.
       /// </summary>
       public static void insertupdate(string cm,string cm1)
       {
           cm.Replace(";","");
           cm1.Replace(";","");
           OracleCommand cmd1 = new OracleCommand(cm, GetConnection());
          int g=0;
           try
           {
             g=  cmd1.ExecuteNonQuery();

             if (g == 0)
             {
                 cmd1.Connection.Close();
                 cmd1 = new OracleCommand(cm1, GetConnection());
                 cmd1.ExecuteNonQuery();
             }

 
           }
           catch (Exception ex)
           {
               LogWriter.WriteLog(ex);
           }
           finally
           {
               cmd1.Connection.Close();
           }
       }
      
       /// <summary>
       /// CommandBehavior.CloseConnection ties the connection's lifetime to the reader, so the
       /// caller must close the returned reader to release the connection.
       /// </summary>
       public static OracleDataReader getrd(string cm)
       {
            cm.Replace(";","");
           OracleConnection con = GetConnection();
            OracleCommand cmd = new OracleCommand(cm, con);
            return cmd.ExecuteReader(CommandBehavior.CloseConnection);
        }

       /// <summary>
       /// Gives each command its own connection. The update runs first, and the insert runs only if
       /// the update affected zero rows. Both connections are closed in finally whether or not the
       /// insert ran.
       /// </summary>
       public static void executeparam(ref OracleCommand _updcmd, ref OracleCommand _inscmd)
       {
           int i =0;
           _inscmd.Connection = GetConnection();
           _updcmd.Connection = GetConnection();
          
           try
           {
               i=_updcmd.ExecuteNonQuery();

               if (i == 0)
               {
                   _inscmd.ExecuteNonQuery();
               }

              
           }
           catch (Exception ex)
           {
               LogWriter.WriteLog(ex);
           }
           finally
           {
              _updcmd.Connection.Close();
              _inscmd.Connection.Close();

           }
       }

       /// <summary>
       /// If Fill throws before it creates the "table" table, the lookup below returns null instead
       /// of an empty table.
       /// </summary>
       public static DataTable getTable(string cm)
       {
           cm.Replace(";", "");
           DataSet ds = new DataSet();
           OracleDataAdapter cmd = new OracleDataAdapter(cm, GetConnection());
           try
           {
               cmd.Fill(ds, "table");
               
           }
           catch (Exception ex)
           {
               LogWriter.WriteLog(ex);
           }
           finally
           {
               cmd.SelectCommand.Connection.Close();
           }
           return ds.Tables["table"];
       }

       /// <summary>
       /// Fills one table per query, named table1, table2 and so on in array order. An exception
       /// stops the loop, so with three queries where the second fails, the set holds only table1.
       /// </summary>
       public static DataSet getds(string[] cm)
       {
            DataSet ds1 = new DataSet();
           try
           {
               int i = 1;
               foreach (string ch in cm)
               {
                   ch.Replace(";","");
                   OracleDataAdapter cmd1 = new OracleDataAdapter(ch, GetConnection());
                   cmd1.Fill(ds1,"table"+i.ToString());
                   cmd1.SelectCommand.Connection.Close();
                   i = i + 1;
               }
           }
           catch (Exception ex)
           {
               LogWriter.WriteLog(ex);
           }
           return ds1;
       }


       /// <summary>
       /// Returns the first column of the first row as text. Convert.ToString turns a null or
       /// DBNull result into an empty string, and an error also leaves the empty string.
       /// </summary>
       public static string getstrdata(string cm)
       {
           cm.Replace(";","");
           string s="";
           OracleCommand cmd = new OracleCommand(cm,GetConnection());
           try
           {
                s = Convert.ToString(cmd.ExecuteScalar());
           }
           catch (Exception ex)
           {
               LogWriter.WriteLog(ex);
           }
           finally
           {
               cmd.Connection.Close();
           }
                return s;
       }

       public static void Excutecomdparm(ref OracleCommand _cm)
       {
           _cm.Connection = GetConnection();
           try
           {
               _cm.ExecuteNonQuery();
           }
           catch (Exception ex)
           {
               LogWriter.WriteLog(ex);
           }
           finally
           {
               _cm.Connection.Close();
           }
       }

       /// <summary>
       /// Runs cm as a query, and runs cm1 only when that query returns no rows. This is a
       /// check-then-create sequence in which the caller supplies both statements.
       /// </summary>
       public static void CreateTable(string cm, string cm1)
       {
           cm.Replace(";", "");
           cm1.Replace(";","");
           OracleCommand cmd1 = new OracleCommand(cm, GetConnection());
           try
           {
               OracleDataReader rd= cmd1.ExecuteReader();

               if (!rd.HasRows)
               {
                   cmd1.Connection.Close();
                   cmd1 = new OracleCommand(cm1, GetConnection());
                   cmd1.ExecuteNonQuery();
               }


           }
           catch (Exception ex)
           {
               LogWriter.WriteLog(ex);
           }
           finally
           {
               cmd1.Connection.Close();
           }
       }
       
       /// <summary>
       /// Follows the same sequence as CreateTable: cm1 runs only when the cm query returns no
       /// rows.
       /// </summary>
       public static void insertDatainTable(string cm, string cm1)
       {
           cm.Replace(";", "");
           cm1.Replace(";","");
           OracleCommand cmd1 = new OracleCommand(cm, GetConnection());
           try
           {
               OracleDataReader rd = cmd1.ExecuteReader();

               if (!rd.HasRows)
               {
                   cmd1.Connection.Close();
                   cmd1 = new OracleCommand(cm1, GetConnection());
                   cmd1.ExecuteNonQuery();
               }
           }

           catch (Exception ex)
           {
               LogWriter.WriteLog(ex);
           }
           finally
           {
               cmd1.Connection.Close();
           }
       }

       public static void dbmaint()
       {
       }
       
        /// <summary>
        /// Returns true when the query yields at least one row. Unlike the other helpers, it does
        /// not log errors but throws them on to the caller.
        /// </summary>
        public static bool Exist(string cm)
        {
             OracleCommand cmd =new OracleCommand(cm,GetConnection());
             bool check = false;
             try
             {
                 OracleDataReader rd= cmd.ExecuteReader();
                 if (rd.HasRows)
                 {
                     check = true;
                 }

             }
             catch(Exception ex)
             {
                 throw ex;
             }
             finally
             {
                 cmd.Connection.Close();
             }
             return check;


        }
   }
}
