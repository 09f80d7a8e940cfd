#!/bin/bash
# PostgreSQL 15 を起動し、SK2130 のロール・データベース・テーブルを作成する（二度流しても良い）。
set -e
cd "$(dirname "$0")"
pg_ctlcluster 15 main start >/dev/null 2>&1 || pg_ctlcluster 15 main status >/dev/null
for i in $(seq 1 30); do
    su postgres -c "psql -qtAc 'SELECT 1'" >/dev/null 2>&1 && break
    sleep 1
done
su postgres -c "psql -qtAc \"SELECT 1 FROM pg_roles WHERE rolname = 'sk2130'\"" | grep -q 1 ||
    su postgres -c "psql -qc \"CREATE ROLE sk2130 LOGIN PASSWORD 'sk2130'\""
su postgres -c "psql -qtAc \"SELECT 1 FROM pg_database WHERE datname = 'sk2130'\"" | grep -q 1 ||
    su postgres -c "psql -qc \"CREATE DATABASE sk2130 OWNER sk2130 ENCODING 'UTF8' TEMPLATE template0\""
PGOPTIONS="-c client_min_messages=warning" PGPASSWORD=sk2130 psql -q -h localhost -U sk2130 -d sk2130 -v ON_ERROR_STOP=1 -f schema.sql
