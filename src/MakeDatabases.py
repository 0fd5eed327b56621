#!/usr/bin/env python3
"""Makes the application's databases from their SQL text: MakeDatabases.py OUTDIR X/NAME.ACCDB.sql ... writes
OUTDIR/X/NAME.ACCDB, an SQLite file (the .ACCDB/.MDB files are SQLite files, see stubs/OleDb.vb)."""
import os, sqlite3, sys

out = sys.argv[1]
for src in sys.argv[2:]:
    rel = src.replace("\\", "/")
    dst = os.path.join(out, rel[:-len(".sql")])
    os.makedirs(os.path.dirname(dst), exist_ok=True)
    if os.path.exists(dst):
        os.remove(dst)
    con = sqlite3.connect(dst)
    with open(rel, encoding="utf-8") as f:
        con.executescript(f.read())
    con.commit()
    con.execute("VACUUM")
    con.close()
