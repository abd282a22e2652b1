[ldbGetSysdatetime]
SELECT to_char(localtimestamp, 'YYYYMMDDHH24MISS') AS str_value

[ldbGetAge]
SELECT date_part('year', age(current_date, '&1'::date))::integer AS lng_value

[ldbGetNengoInfos]
SELECT cd, name, startdate, enddate FROM nengo ORDER BY startdate
