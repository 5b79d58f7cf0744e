/* Stand-in for the maker's native ags_sqlite.dll, handing on to SQLite 3. Databases and result
 * tables are reached through small integer handles (indexes into the tables below), since the
 * program keeps them in 32-bit Integers. Error texts go back through char** (the declarations
 * marshal errstr as LPStr ByRef). File names take "\" as a separator, as on Windows. */
#include <sqlite3.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define MAX_HANDLES 256

static sqlite3 *dbs[MAX_HANDLES];
static struct { char **cells; int rows, cols; } tables[MAX_HANDLES];

static void set_error(char **errstr, const char *msg)
{
    if (errstr) *errstr = strdup(msg ? msg : "error");
}

int sqlite_open(const char *filename, int mode, char **errstr)
{
    int h;
    sqlite3 *db = NULL;
    char path[4096], *p;
    (void)mode;
    snprintf(path, sizeof path, "%s", filename ? filename : "");
    for (p = path; *p; p++)
        if (*p == '\\') *p = '/';
    for (h = 1; h < MAX_HANDLES && dbs[h]; h++)
        ;
    if (h == MAX_HANDLES) {
        set_error(errstr, "too many open databases");
        return 0;
    }
    if (sqlite3_open(path, &db) != SQLITE_OK) {
        set_error(errstr, db ? sqlite3_errmsg(db) : "cannot open database");
        sqlite3_close(db);
        return 0;
    }
    dbs[h] = db;
    return h;
}

void sqlite_close(int h)
{
    if (h > 0 && h < MAX_HANDLES && dbs[h]) {
        sqlite3_close(dbs[h]);
        dbs[h] = NULL;
    }
}

/* Row 0 of a result holds the column names; *rows counts the data rows after it. */
int sqlite_get_table(int h, const char *sql, int *results, int *rows, int *cols, char **errstr)
{
    int t, rc;
    char *err = NULL;
    *results = 0;
    *rows = 0;
    *cols = 0;
    if (h <= 0 || h >= MAX_HANDLES || !dbs[h]) {
        set_error(errstr, "database not open");
        return SQLITE_MISUSE;
    }
    for (t = 1; t < MAX_HANDLES && tables[t].cells; t++)
        ;
    if (t == MAX_HANDLES) {
        set_error(errstr, "too many open results");
        return SQLITE_NOMEM;
    }
    rc = sqlite3_get_table(dbs[h], sql, &tables[t].cells, rows, cols, &err);
    if (rc != SQLITE_OK) {
        set_error(errstr, err ? err : sqlite3_errstr(rc));
        sqlite3_free(err);
        return rc;
    }
    tables[t].rows = *rows;
    tables[t].cols = *cols;
    *results = t;
    return SQLITE_OK;
}

int sqlite_free_table(int t)
{
    if (t > 0 && t < MAX_HANDLES && tables[t].cells) {
        sqlite3_free_table(tables[t].cells);
        tables[t].cells = NULL;
    }
    return 0;
}

/* Copies cell (row, col) into buf as a C string; NULL cells come back empty. */
int ags_sqlite_get_result_buf(int t, int row, int col, int nrows, int ncols, char *buf, int len)
{
    const char *cell;
    int n;
    (void)nrows;
    if (len <= 0) return 0;
    buf[0] = 0;
    if (t <= 0 || t >= MAX_HANDLES || !tables[t].cells) return 0;
    if (row < 0 || row > tables[t].rows || col < 0 || col >= ncols || ncols != tables[t].cols) return 0;
    cell = tables[t].cells[row * ncols + col];
    if (!cell) return 0;
    n = (int)strlen(cell);
    if (n > len - 1) n = len - 1;
    memcpy(buf, cell, (size_t)n);
    buf[n] = 0;
    return n;
}
