--VERSION: !V1.0.0
-- The regimes that the viewers hold data for.
SELECT DISTINCT REGIMEN FROM {0} WHERE NUM_DOC > 0 ORDER BY REGIMEN
