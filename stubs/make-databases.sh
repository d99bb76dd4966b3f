#!/bin/sh
# Makes the four stand-in Article 5 databases DIR/WRC12.mdb .. DIR/WRC23.mdb afresh from
# article5.sql (SQLite files, read through stubs/OleDb.vb). They differ only in the srs_ooak row.
# Usage: sh stubs/make-databases.sh DIR   (needs the sqlite3 program, Debian package sqlite3)
set -e
DIR="$1"
SQL="$(dirname "$0")/article5.sql"
mkdir -p "$DIR"
for EDITION in 12 15 19 23; do
    rm -f "$DIR/WRC$EDITION.mdb"
    { cat "$SQL"; echo "INSERT INTO srs_ooak VALUES ($EDITION, 0);"; } | sqlite3 -bail "$DIR/WRC$EDITION.mdb"
done
