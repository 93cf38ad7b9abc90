#!/bin/bash
# Installs and starts MariaDB, the SQL Server stand-in and the page; returns once the page answers.
set -e
cd "$(dirname "$0")"
export DEBIAN_FRONTEND=noninteractive
apt-get update -q
apt-get install -y -q mono-fastcgi-server4 mono-devel nginx-light mariadb-server
service mariadb start </dev/null >mariadb.log 2>&1
mariadb <db/PABAPP.sql
dotnet build src
dotnet build stubs/SqlServer
dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll "Server=/run/mysqld/mysqld.sock;Protocol=Unix;User ID=root;Database=PABAPP" >sqlserver.log 2>&1 &
fastcgi-mono-server4 /applications=/:$PWD/src /socket=tcp:127.0.0.1:9000 >mono.log 2>&1 &
nginx -c $PWD/nginx.conf >nginx.log 2>&1 &
jobs -p >run.pids
for i in {1..30}; do (echo >/dev/tcp/127.0.0.1/1433) 2>/dev/null && break; sleep 1; done
curl -sf --retry 30 --retry-connrefused --retry-delay 1 -o /dev/null http://127.0.0.1:8080/track_QNo.aspx
