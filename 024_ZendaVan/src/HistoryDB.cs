/*
 * Keeps a history of loaded web pages in a database file under the user path, one row per URL with
 * title, domain, hit count and last visit time. OnWebPageLoaded records each load, and the Get
 * methods return DataSets for time windows or orderings. DoMaintenance drops rows older than
 * twenty days. Each method that touches the data opens the database and closes it before
 * returning, early exits included.
 */
using System;

namespace ZendaVan
{
  public class HistoryDB : Database
  {
    public HistoryDB()
      : base(Pronto.Strings.Pathes.User + @"\webhistory.sdf")
    { }

    static string Table = "VisitedPages";
    public static string FieldTitle = "Title";
    public static string FieldURL = "URL";
    public static string FieldDomain = "Domain";
    public static string FieldHitCount = "HitCount";
    public static string FieldVisited = "Visited";

    /// <summary>
    /// Doubles single quotes so a value can sit inside a quoted SQL literal, O'Neil becoming
    /// O''Neil; null passes through.
    /// </summary>
    private static string EscapeSql(string value)
    {
      if (value == null)
        return value;
      return value.Replace("'", "''");
    }

    protected override string GetCreateTableSQL()
    {
      string sql = "CREATE TABLE " + Table;
      sql += "(";
      sql += FieldTitle + " nvarchar(510),";
      sql += FieldURL + " nvarchar(510),";
      sql += FieldDomain + " nvarchar(510),";
      sql += FieldHitCount + " integer,";
      sql += FieldVisited + " datetime";
      sql += ")";
      return sql;
    }

    /// <summary>
    /// Indexes Visited, which the date-window filters and the maintenance delete compare against.
    /// </summary>
    protected override string GetCreateIndexSQL()
    {
      string sql = "CREATE INDEX VisitIndex ON ";
      sql += Table;
      sql += " (";
      sql += FieldVisited;
      sql += ")";
      return sql;
    }

    public void OnWebPageLoaded(string title, string url, string domain)
    {
      // do not store internal resources
      try
      {
        string resPrefix = "res://";
        if (url.Substring(0, resPrefix.Length) == resPrefix)
          return;
      }
      catch (Exception) { }

      if (!Open())
        return;

      System.Data.DataSet recordsDS = GetRecords(HistoryDB.Table, HistoryDB.FieldURL + " = '" + EscapeSql(url) + "'", "");
      if (recordsDS == null)
      {
        Close();
        return;
      }
      System.Data.DataTableReader recordsRD = recordsDS.CreateDataReader();
      if (recordsRD == null)
      {
        Close();
        return;
      }

      // remove "www." from domain
      try
      {
        if (domain.Substring(0, 4) == "www.")
          domain = domain.Substring(4, domain.Length - 4);
      }
      catch (Exception) { }

      // New rows start at a hit count of 0, so the count equals the number of repeat visits: the
      // third visit to a URL leaves 2.
      int hitCount = 0;
      // A URL keeps one row: a repeat visit gives that row the incremented count and the new
      // Visited time, and no further row is inserted.
      if (recordsRD.Read()) // URL exists?
      {
        hitCount = Convert.ToInt32(recordsRD[HistoryDB.FieldHitCount].ToString());
        hitCount++;
        string updateExpr = "";
        updateExpr += HistoryDB.FieldHitCount + " = '" + hitCount.ToString() + "'";
        UpdateRecords(HistoryDB.Table, HistoryDB.FieldURL + " = '" + EscapeSql(url) + "'", updateExpr);
        // The time and URL are handed to Exec as the parameters @p0 and @p1.
        Exec("UPDATE " + Table + " SET " + FieldVisited + " = @p0 WHERE " + FieldURL + " = @p1", DateTime.Now, url);
      }
      else
      {
      string sql = "";
      sql += "'" + title.Replace("'", "''") + "', ";
      sql += "'" + EscapeSql(url) + "', ";
      sql += "'" + EscapeSql(domain) + "', ";
      sql += "'" + hitCount.ToString() + "', ";
      sql += "'" + DateTime.Now.ToString() + "'";
      AddRecord(HistoryDB.Table, sql);
      }

      recordsRD.Close();
      recordsDS.Dispose();

      Close();
    }

    public System.Data.DataSet GetTodayRecords()
    {
      // The nearest matching weekday is today itself, so the window runs from midnight today to
      // midnight tomorrow.
      return GetDayOfWeekRecords(DateTime.Now.DayOfWeek);
    }

    public System.Data.DataSet GetBySiteRecords()
    {
      if (!Open())
        return null;
      System.Data.DataSet ds = GetRecords(HistoryDB.Table, "", FieldDomain + ", " + FieldTitle + ", " + FieldURL);
      Close();
      return ds;
    }

    public System.Data.DataSet GetMostVisitedRecords()
    {
      if (!Open())
        return null;
      System.Data.DataSet ds = GetRecords(HistoryDB.Table, "", HistoryDB.FieldHitCount + " DESC, " + FieldURL);
      Close();
      return ds;
    }

    public System.Data.DataSet GetTodayInOrderRecords()
    {
      if (!Open())
        return null;

      DateTime dtToday = DateTime.Now.Date;
      DateTime dtTomorrow = dtToday.AddDays(1);

      string filter = "";
      filter += HistoryDB.FieldVisited + " >= '" + dtToday.ToString() + "'";
      filter += " AND ";
      filter += HistoryDB.FieldVisited + " < '" + dtTomorrow.ToString() + "'";

      System.Data.DataSet ds = GetRecords(HistoryDB.Table, filter, HistoryDB.FieldVisited);
      Close();

      return ds;
    }

    /// <summary>
    /// Steps back from today until the weekday matches, at most six days, and returns that single
    /// day. Asked for Monday on a Wednesday, it goes back two days and filters Visited from Monday
    /// 00:00 to before Tuesday 00:00.
    /// </summary>
    public System.Data.DataSet GetDayOfWeekRecords(DayOfWeek dayOfWeek)
    {
      if (!Open())
        return null;

      DateTime dtDayCur = DateTime.Now.Date;
      while (dtDayCur.DayOfWeek != dayOfWeek)
        dtDayCur = dtDayCur.AddDays(-1);
      DateTime dtDayNext = dtDayCur.AddDays(1);

      string filter = "";
      filter += HistoryDB.FieldVisited + " >= '" + dtDayCur.ToString() + "'";
      filter += " AND ";
      filter += HistoryDB.FieldVisited + " < '" + dtDayNext.ToString() + "'";

      System.Data.DataSet ds = GetRecords(HistoryDB.Table, filter,
        FieldDomain + ", " + FieldTitle + ", " + FieldURL);
      Close();

      return ds;
    }

    /// <summary>
    /// The window starts at Monday of the current week, moved back seven days per weeksAgo, and
    /// spans seven days: 0 gives this week, 1 the week before. On a Sunday the walk goes back six
    /// days.
    /// </summary>
    public System.Data.DataSet GetWeekOfRecords(int weeksAgo)
    {
      if (!Open())
        return null;

      DateTime dtDayCur = DateTime.Now.Date;
      while (dtDayCur.DayOfWeek != DayOfWeek.Monday)
        dtDayCur = dtDayCur.AddDays(-1);
      dtDayCur = dtDayCur.AddDays(-7 * weeksAgo);
      DateTime dtDayNext = dtDayCur.AddDays(7);

      string filter = "";
      filter += HistoryDB.FieldVisited + " >= '" + dtDayCur.ToString() + "'";
      filter += " AND ";
      filter += HistoryDB.FieldVisited + " < '" + dtDayNext.ToString() + "'";

      System.Data.DataSet ds = GetRecords(HistoryDB.Table, filter,
        FieldDomain + ", " + FieldTitle + ", " + FieldURL);
      Close();

      return ds;
    }

    /// <summary>
    /// Returns DateTime.MinValue when the database cannot be opened or the URL has no row.
    /// </summary>
    public DateTime GetLastVisited(string url)
    {
      DateTime date = System.DateTime.MinValue;
      if (!Open())
        return date;

      string filter = FieldURL + " = '" + EscapeSql(url) + "'";
      System.Data.DataSet ds = GetRecords(HistoryDB.Table, filter, FieldVisited + " DESC");
      if (ds != null)
      {
        System.Data.DataTableReader r = ds.CreateDataReader();
        if ((r != null) && r.Read())
          date = (DateTime)r[HistoryDB.FieldVisited];
      }
      Close();

      return date;
    }

    public void DoMaintenance()
    {
      if (!Open())
        return;

      DateTime dtToday = DateTime.Now.Date;
      // Rows whose last visit is before midnight twenty days ago are deleted; a URL revisited
      // since then keeps its row, because Visited holds the latest visit.
      DateTime dtHistory = dtToday.AddDays(-20);

      string filter = "";
      filter += HistoryDB.FieldVisited + " < '" + dtHistory.ToString() + "'";
      this.DeleteRecords(HistoryDB.Table, filter);

      Close();
    }
  }
}
